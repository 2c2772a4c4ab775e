' Stand-in for the Bunifu UI control library (not served): only the members that the
' project's designers use. BunifuElipse rounds its target's corners; BunifuCircleProgressbar
' draws Value of MaxValue as a ring with its percentage.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Bunifu.Framework.UI

    Public Class BunifuElipse
        Inherits Component

        Private _target As Control
        Public Property ElipseRadius As Integer = 5

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property TargetControl As Control
            Get
                Return _target
            End Get
            Set(value As Control)
                If _target IsNot Nothing Then RemoveHandler _target.SizeChanged, AddressOf Redondear
                _target = value
                If _target IsNot Nothing Then
                    AddHandler _target.SizeChanged, AddressOf Redondear
                    Redondear(_target, EventArgs.Empty)
                End If
            End Set
        End Property

        Private Sub Redondear(sender As Object, e As EventArgs)
            Dim w = _target.Width, h = _target.Height, d = ElipseRadius * 2
            If w <= 0 OrElse h <= 0 OrElse d <= 0 Then Return
            Dim p As New GraphicsPath()
            p.AddArc(0, 0, d, d, 180, 90)
            p.AddArc(w - d, 0, d, d, 270, 90)
            p.AddArc(w - d, h - d, d, d, 0, 90)
            p.AddArc(0, h - d, d, d, 90, 90)
            p.CloseFigure()
            _target.Region = New Region(p)
        End Sub
    End Class

    Public Class BunifuCircleProgressbar
        Inherits UserControl

        Private _value As Integer
        Public Property MaxValue As Integer = 100
        Public Property LabelVisible As Boolean = True
        Public Property LineProgressThickness As Integer = 8
        Public Property LineThickness As Integer = 6
        Public Property ProgressBackColor As Color = Color.Gainsboro
        Public Property ProgressColor As Color = Color.SeaGreen
        Public Property animated As Boolean
        Public Property animationIterval As Integer = 5
        Public Property animationSpeed As Integer = 300

        Public Sub New()
            DoubleBuffered = True
        End Sub

        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(v As Integer)
                _value = v
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim m = Math.Max(LineThickness, LineProgressThickness)
            Dim r As New Rectangle(m, m, Width - 2 * m, Height - 2 * m)
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Using pb As New Pen(ProgressBackColor, LineThickness), pp As New Pen(ProgressColor, LineProgressThickness)
                g.DrawEllipse(pb, r)
                If MaxValue > 0 Then g.DrawArc(pp, r, -90, CSng(360.0 * Value / MaxValue))
            End Using
            If LabelVisible Then
                Dim t = If(MaxValue > 0, CInt(100.0 * Value / MaxValue), 0).ToString() & "%"
                TextRenderer.DrawText(g, t, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If
        End Sub
    End Class

End Namespace
