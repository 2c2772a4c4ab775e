' Stand-in for the .NET Framework chart control (System.Windows.Forms.DataVisualization, which Mono
' ships only as a shell): only the types and members that Form14 uses. It keeps the chart areas,
' legends, series and their points; it renders no chart, it paints each point's label and value
' as text.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum ChartColorPalette
        None
    End Enum

    Public Enum SeriesChartType
        Column
        Doughnut
    End Enum

    ''' <summary>An element that a chart's collections look up by name.</summary>
    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    ''' <summary>A chart's areas, legends or series, by index or by name.</summary>
    Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
        Inherits Collection(Of T)

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each Elemento As T In Me
                    If Elemento.Name = name Then Return Elemento
                Next
                Throw New ArgumentException("No existe el elemento '" & name & "' en la colección.")
            End Get
        End Property
    End Class

    Public Class Axis
        Public Property TitleFont As Font
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public ReadOnly Property AxisX As New Axis
    End Class

    Public Class Legend
        Inherits ChartNamedElement
        Public Property Font As Font
        Public Property IsTextAutoFit As Boolean = True
    End Class

    Public Class DataPoint
        ''' <summary>The X value given to AddXY, as text.</summary>
        Public Property AxisLabel As String = ""
        Public Property YValues As Double() = {0}
        Public Property Color As Color = Color.Empty
        Public Property Tag As Object
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>Adds a point with the X and Y given and returns its index.</summary>
        Public Function AddXY(xValue As Object, yValue As Object) As Integer
            Add(New DataPoint With {.AxisLabel = Convert.ToString(xValue), .YValues = {Convert.ToDouble(yValue)}})
            Return Count - 1
        End Function
    End Class

    Public Class Series
        Inherits ChartNamedElement
        Public ReadOnly Property Points As New DataPointCollection
        Public Property ChartArea As String = ""
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property Font As Font
        Public Property IsValueShownAsLabel As Boolean
        Public Property IsXValueIndexed As Boolean
        Public Property IsVisibleInLegend As Boolean = True
        Public Property LabelForeColor As Color = Color.Black
        Public Property Legend As String = ""
        Public Property MarkerSize As Integer = 5
        Public Property ToolTip As String = ""
        Public Property LabelToolTip As String = ""
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property ChartAreas As New ChartNamedElementCollection(Of ChartArea)
        Public ReadOnly Property Legends As New ChartNamedElementCollection(Of Legend)
        Public ReadOnly Property Series As New ChartNamedElementCollection(Of Series)
        Public Property Palette As ChartColorPalette
        Public Property PaletteCustomColors As Color() = {}
        Public Property BorderlineColor As Color = Color.Black

        Public Sub New()
            ' The designer gives the chart a transparent background.
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>A column per series under its name, a line per point: its label and value, in the point's colour.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim Ancho As Integer = Width \ Math.Max(1, Series.Count)
            For i As Integer = 0 To Series.Count - 1
                e.Graphics.DrawString(Series(i).Name, Font, Brushes.DimGray, i * Ancho, 0)
                For j As Integer = 0 To Series(i).Points.Count - 1
                    Dim P As DataPoint = Series(i).Points(j)
                    Using Pincel As New SolidBrush(If(P.Color.IsEmpty, ForeColor, P.Color))
                        e.Graphics.DrawString(P.AxisLabel & ": " & P.YValues(0), Font, Pincel, i * Ancho, (j + 1) * Font.Height)
                    End Using
                Next
            Next
        End Sub
    End Class
End Namespace
