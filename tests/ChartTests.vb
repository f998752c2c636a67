Imports System.IO
Imports Xunit

Public Class ChartTests
    Private Shared Function Plotted() As Desk
        ' This loads two.s2p, defines an IL test on S(2,1) and an RL test on S(1,1), then plots
        ' only row 0. The chart therefore starts with the single IL series.
        Dim desk As New Desk()
        desk.Click("Load_SnP_Click", Desk.Data("two.s2p"))
        desk.AddTest("IL", "S", 2, 1)
        desk.AddTest("RL", "S", 1, 1, 75)
        desk.Plot(0)
        Return desk
    End Function

    <Fact>
    Public Sub EachPlottedTestIsOneSeriesAndPlottingAgainReplacesItsPoints()
        Using desk As Desk = Plotted()
            Dim chart = desk.Form.Chart1
            Assert.Equal({"IL"}, chart.Series.Select(Function(line) line.Name))
            ' Plotting the same row again must not add a second series. The 3 points match the
            ' three frequencies of the fixture.
            desk.Plot(0)
            Assert.Equal(3, chart.Series("IL").Points.XValues.Count)
            desk.Plot(1)
            Assert.Equal({"IL", "RL"}, chart.Series.Select(Function(line) line.Name))
            ' Selecting row 0 chooses which series the single-series clear removes.
            desk.ClickRow(desk.Form.DataGridView_TestName, 0)
            desk.Click("Button_Clear1Series_Click")
            Assert.Equal({"RL"}, chart.Series.Select(Function(line) line.Name))
            desk.Click("Button_ClearAllSeries_Click")
            Assert.Empty(chart.Series)
        End Using
    End Sub

    <Fact>
    Public Sub TheWheelZoomsTheXAxisAboutThePointer()
        Using desk As Desk = Plotted()
            Dim axis = desk.Form.Chart1.ChartAreas(0).AxisX
            Dim minimum As Double = axis.Minimum, maximum As Double = axis.Maximum
            ' The pointer sits at a quarter of the width, and x is the axis value under it, found
            ' by mapping pixels linearly onto the axis range.
            Dim pointer As Integer = desk.Form.Chart1.Width \ 4
            Dim x As Double = pointer * (maximum - minimum) / desk.Form.Chart1.Width + minimum
            ' A wheel delta of 120 is one notch. The test expects the span to shrink by 1.2, to
            ' centre on x, and to keep an interval of one tenth of the span.
            desk.Click("chart1_zoom", Nothing, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.None, 0, pointer, 10, 120))
            Assert.Equal((maximum - minimum) / 1.2, axis.Maximum - axis.Minimum, 2)
            Assert.Equal(x, (axis.Maximum + axis.Minimum) / 2, 2)
            Assert.Equal((axis.Maximum - axis.Minimum) / 10, axis.Interval, 6)
        End Using
    End Sub

    <Fact>
    Public Sub SaveFigureWritesThePlotAfterAClickOnTheChart()
        Using desk As Desk = Plotted()
            ' Saving before the chart has been clicked must write no PNG and report one error.
            desk.Click("Button_SaveFigure_Click")
            Assert.Empty(Directory.GetFiles(desk.Folder, "*.png"))
            Assert.StartsWith("Figure Save ERROR!", Assert.Single(desk.Messages))
            desk.Messages.Clear()
            desk.Click("Chart1_Click")
            desk.Click("Button_SaveFigure_Click")
            ' The file name starts with Test_Chart_ and the test name IL.
            Dim figure As String = Assert.Single(Directory.GetFiles(desk.Folder, "Test_Chart_IL__*.png"))
            Assert.StartsWith("Figure Saved:", Assert.Single(desk.Messages))
            Using picture As New Drawing.Bitmap(figure)
                Assert.Equal(desk.Form.Chart1.Size, picture.Size)
                ' This scans the middle pixel column for a strongly red pixel, expecting the
                ' plotted line to be drawn in red.
                Dim red = Enumerable.Range(0, picture.Height).Select(Function(j) picture.GetPixel(picture.Width \ 2, j))
                Assert.Contains(red, Function(colour) colour.R > 200 And colour.G < 80 And colour.B < 80)
            End Using
        End Using
    End Sub
End Class
