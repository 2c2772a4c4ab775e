Public Class Form2

    ''' <summary>
    ''' Selects the country whose code is Pais_F in ComboBox1.
    ''' </summary>
    Public Sub BuscarComboPais(ByVal Pais_F As String)
        ComboBox1.SelectedValue = Pais_F
    End Sub

End Class
