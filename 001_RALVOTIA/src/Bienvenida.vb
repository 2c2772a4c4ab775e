''' <summary>
''' Splash form that counts Timer1 ticks from load and closes itself on the 30th, so it stays up for
''' 30 timer intervals.
''' </summary>
Public Class Bienvenida
    Dim Tics As Integer

    Private Sub Bienvenida_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Tics = Tics + 1
        If Tics = 30 Then
            Me.Close()
            Tics = 0
        End If
    End Sub
End Class
