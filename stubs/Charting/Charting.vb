' Stand-in for System.Windows.Forms.DataVisualization.Charting, whose Mono assembly is an empty
' shell that throws NotImplementedException. It holds only the members that the form uses, written
' from those callers; the drawing is handed to ZedGraph. Fonts, colours, legend settings, tooltips
' and label formats are kept without effect.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Forms
Imports ZedGraph

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum SeriesChartType
        FastLine
    End Enum

    ''' <summary>
    ''' A line chart drawn by ZedGraph from its first chart area, its series and its first title.
    ''' </summary>
    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property ChartAreas As ChartElementCollection(Of ChartArea)
        Public ReadOnly Property Legends As ChartElementCollection(Of Legend)
        Public ReadOnly Property Series As SeriesCollection
        Public ReadOnly Property Titles As TitleCollection

        Public Sub New()
            ChartAreas = New ChartElementCollection(Of ChartArea)(Me)
            Legends = New ChartElementCollection(Of Legend)(Me)
            Series = New SeriesCollection(Me)
            Titles = New TitleCollection(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        End Sub

        ' The designer brackets its settings with these calls; the chart draws from its current
        ' settings at every paint, so there is nothing to defer.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' Draws the chart into an image of the control's size and writes it through a managed
        ''' stream. A chart without a chart area throws before the file is opened.
        ''' </summary>
        Public Sub SaveImage(fileName As String, format As ImageFormat)
            Using picture As New Bitmap(Math.Max(Width, 1), Math.Max(Height, 1))
                Using g As Graphics = Graphics.FromImage(picture)
                    BuildPane(New RectangleF(0, 0, picture.Width, picture.Height)).Draw(g)
                End Using
                Using stream As New FileStream(fileName, FileMode.Create)
                    picture.Save(stream, format)
                End Using
            End Using
        End Sub

        ' Mono hands the mouse wheel to the focused control, so a click on the chart focuses it.
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If ChartAreas.Count > 0 Then BuildPane(ClientRectangle).Draw(e.Graphics)
        End Sub

        ''' <summary>
        ''' The minimum and maximum that the drawing uses on the axis.
        ''' </summary>
        Friend Function DrawnRange(isXAxis As Boolean) As Double()
            Dim pane As GraphPane = BuildPane(New RectangleF(0, 0, Math.Max(Width, 1), Math.Max(Height, 1)))
            Dim scale As Scale = If(isXAxis, pane.XAxis.Scale, pane.YAxis.Scale)
            Return {scale.Min, scale.Max}
        End Function

        Private Function BuildPane(bounds As RectangleF) As GraphPane
            Dim area As ChartArea = ChartAreas(0)
            Dim title As String = If(Titles.Count > 0, Titles(0).Text, "")
            Dim pane As New GraphPane(bounds, title, area.AxisX.Title, area.AxisY.Title)
            Dim colours As New ColorSymbolRotator()
            For Each line As Series In Series
                pane.AddCurve(line.Name, line.Points.XValues.ToArray(), line.Points.YValues.ToArray(), colours.NextColor, SymbolType.None)
            Next
            area.AxisX.ApplyTo(pane.XAxis.Scale)
            area.AxisY.ApplyTo(pane.YAxis.Scale)
            Using g As Graphics = CreateGraphics()
                pane.AxisChange(g)
            End Using
            Return pane
        End Function
    End Class

    ''' <summary>
    ''' A part of a chart; the chart's collections tell it which chart it belongs to.
    ''' </summary>
    Public MustInherit Class ChartElement
        Friend Owner As Chart

        Friend Sub Redraw()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' The chart's list of areas, legends, series or titles; every change redraws the chart.
    ''' </summary>
    Public Class ChartElementCollection(Of TElement As ChartElement)
        Inherits Collection(Of TElement)

        Private ReadOnly chart As Chart

        Friend Sub New(owner As Chart)
            chart = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As TElement)
            item.Owner = chart
            MyBase.InsertItem(index, item)
            chart.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            chart.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            chart.Invalidate()
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits ChartElementCollection(Of Series)

        Friend Sub New(owner As Chart)
            MyBase.New(owner)
        End Sub

        Public Overloads Function Add(name As String) As Series
            Dim line As New Series With {.Name = name}
            Add(line)
            Return line
        End Function

        Default Public Overloads ReadOnly Property Item(name As String) As Series
            Get
                Dim line As Series = FindByName(name)
                If line Is Nothing Then Throw New ArgumentException("The chart has no series named " & name & ".")
                Return line
            End Get
        End Property

        Public Function FindByName(name As String) As Series
            Return Me.FirstOrDefault(Function(line) line.Name = name)
        End Function
    End Class

    Public Class TitleCollection
        Inherits ChartElementCollection(Of Title)

        Friend Sub New(owner As Chart)
            MyBase.New(owner)
        End Sub

        Public Overloads Function Add(text As String) As Title
            Dim heading As New Title With {.Text = text}
            Add(heading)
            Return heading
        End Function
    End Class

    Public Class Title
        Inherits ChartElement
        Public Property Text As String = ""
        Public Property Font As Font
    End Class

    Public Class Legend
        Inherits ChartElement
        Public Property Name As String
        Public Property Font As Font
        Public Property TitleFont As Font
        Public Property IsTextAutoFit As Boolean
    End Class

    Public Class ChartArea
        Inherits ChartElement
        Public Property Name As String
        Public Property IsSameFontSizeForAllAxes As Boolean
        Public ReadOnly Property AxisX As Axis
        Public ReadOnly Property AxisY As Axis

        Public Sub New()
            AxisX = New Axis(Me, True)
            AxisY = New Axis(Me, False)
        End Sub
    End Class

    ''' <summary>
    ''' An axis; Minimum, Maximum and Interval left unset (NaN) are chosen by the drawing, and an
    ''' unset Minimum or Maximum reads back the value the drawing uses.
    ''' </summary>
    Public Class Axis
        Private ReadOnly area As ChartArea
        Private ReadOnly isXAxis As Boolean
        Private minimumValue As Double = Double.NaN
        Private maximumValue As Double = Double.NaN
        Private intervalValue As Double = Double.NaN

        Public Property Title As String = ""
        Public Property TitleFont As Font
        Public Property IsLogarithmic As Boolean
        Public ReadOnly Property MinorGrid As New Grid
        Public ReadOnly Property LabelStyle As New LabelStyle

        Friend Sub New(owner As ChartArea, x As Boolean)
            area = owner
            isXAxis = x
        End Sub

        Public Property Minimum As Double
            Get
                Return If(Double.IsNaN(minimumValue), DrawnRange()(0), minimumValue)
            End Get
            Set(value As Double)
                minimumValue = value
                area.Redraw()
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return If(Double.IsNaN(maximumValue), DrawnRange()(1), maximumValue)
            End Get
            Set(value As Double)
                maximumValue = value
                area.Redraw()
            End Set
        End Property

        Public Property Interval As Double
            Get
                Return intervalValue
            End Get
            Set(value As Double)
                intervalValue = value
                area.Redraw()
            End Set
        End Property

        Private Function DrawnRange() As Double()
            If area.Owner Is Nothing Then Return {Double.NaN, Double.NaN}
            Return area.Owner.DrawnRange(isXAxis)
        End Function

        Friend Sub ApplyTo(scale As Scale)
            If Not Double.IsNaN(minimumValue) Then scale.Min = minimumValue
            If Not Double.IsNaN(maximumValue) Then scale.Max = maximumValue
            If Not Double.IsNaN(intervalValue) AndAlso intervalValue > 0 Then scale.MajorStep = intervalValue
        End Sub
    End Class

    Public Class Grid
        Public Property Enabled As Boolean
        Public Property LineColor As Color
        Public Property Interval As Double
    End Class

    Public Class LabelStyle
        Public Property Format As String
    End Class

    Public Class Series
        Inherits ChartElement
        Public Property Name As String
        Public Property ChartArea As String
        Public Property Legend As String
        Public Property Font As Font
        Public Property ChartType As SeriesChartType
        Public Property ToolTip As String
        Public ReadOnly Property Points As DataPointCollection

        Public Sub New()
            Points = New DataPointCollection(Me)
        End Sub
    End Class

    Public Class DataPointCollection
        Private ReadOnly line As Series
        Friend ReadOnly XValues As New List(Of Double)
        Friend ReadOnly YValues As New List(Of Double)

        Friend Sub New(owner As Series)
            line = owner
        End Sub

        Public Sub AddXY(x As Double, y As Double)
            XValues.Add(x)
            YValues.Add(y)
            line.Redraw()
        End Sub

        Public Sub Clear()
            XValues.Clear()
            YValues.Clear()
            line.Redraw()
        End Sub
    End Class
End Namespace
