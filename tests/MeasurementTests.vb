Imports System.IO
Imports Xunit

''' <summary>
''' Follows measurement data from a Touchstone file to numbers. ImportSnP.ImportSnPFile fills a
''' WaveformCollection, the load handler copies the header into the form's boxes and port lists, and
''' tests in the grid are either plotted into Chart1 or written by TakeMeasurement_click as CSV
''' files in the working folder. Window tests go through Desk. Import tests call ImportSnPFile
''' directly on small files written to the temp folder. The mixed-mode theory checks each expected
''' decibel value both on the chart and in the export, so the two routes must agree.
''' </summary>
Public Class MeasurementTests
    <Fact>
    Public Sub LoadingAFileFillsTheBoxesThePortsAndTheCollection()
        Using desk As New Desk()
            ' Ticking Export_RIdB before the load makes the load itself write a CSV with real and
            ' imaginary columns per term. The file name carries Z0 and the source file, and the
            ' wildcard covers the rest of the name.
            desk.Form.Export_RIdB.Checked = True
            desk.Click("Load_SnP_Click", Desk.Data("two.s2p"))
            Dim form As SnP_Tool = desk.Form
            Assert.Equal({"50", "2", "0.1", "0.3", "3"}, {form.box_Z0.Text, form.box_NumberOfPorts.Text, form.box_StartFreq.Text, form.box_StopFreq.Text, form.box_NumberOfPoints.Text})
            Assert.Equal(2, desk.Field("NumberOfPorts"))
            Dim collection As WaveformCollection = desk.Field("SnPWFC")
            ' Each term is stored twice, as S2_1 and as S21. S21 holds -6.0206, which is
            ' 20·log10(0.5) for the 0.5 noted in the comment further down.
            Assert.Equal({"S1_1", "S1_2", "S2_1", "S2_2", "S11", "S12", "S21", "S22"}, collection.WaveformNames)
            Assert.Equal(-6.0206, collection("S21").Y.primaryData(0), 4)
            Assert.Equal({1, 2}, form.ComboBox_p.Items.Cast(Of Integer)())
            Dim export As String = Assert.Single(Directory.GetFiles(desk.Folder, "Sparam_RI_dB_Z50_ohms_two.s2p_*.csv"))
            Assert.StartsWith("X Values (GHz),S1_1 (Real),S1_1 (Img),S1_2 (Real)", File.ReadAllLines(export)(0))
        End Using
    End Sub

    <Fact>
    Public Sub ABrokenFileIsReportedAndTheEarlierDataStay()
        Using desk As Desk = Desk.WithPairs()
            desk.AddTest("dd", "SDD", "A", "B")
            desk.Click("Load_SnP_Click", Desk.Data("broken.s2p"))
            ' The failed import reports an error and keeps the earlier four-port data, so the dd
            ' test made before it still plots.
            Assert.Contains("SnP data import ERROR!", Assert.Single(desk.Messages))
            Assert.Equal(4, desk.Field("NumberOfPorts"))
            desk.Plot(0)
            Assert.Equal(-7.1309464, desk.Form.Chart1.Series("dd").Points.YValues(0), 0.00001)
        End Using
    End Sub

    ' S21 = 0.5 between matched 50-ohm ports becomes 0.5 * 0.96 / 0.99 = 0.4848 at 75 ohms.
    <Fact>
    Public Sub PlottingAnSTestShowsDecibelsAtTheTestZref()
        Using desk As New Desk()
            desk.Click("Load_SnP_Click", Desk.Data("two.s2p"))
            desk.AddTest("IL", "S", 2, 1, 75)
            desk.Plot(0)
            Dim points = desk.Form.Chart1.Series("IL").Points
            ' The header's 0.1 to 0.3 in the start and stop boxes come out as 100, 200 and 300 on
            ' the chart axis. The level is 20·log10(0.4848), about -6.29 dB.
            Assert.Equal({100.0, 200.0, 300.0}, points.XValues)
            Assert.All(points.YValues, Sub(y) Assert.Equal(20 * Math.Log10(0.5 * 0.96 / 0.99), y, 6))
        End Using
    End Sub

    <Fact>
    Public Sub PlottingAZTestShowsTheImpedanceStepInOhmsAgainstNanoseconds()
        Using desk As New Desk()
            Dim file As String = Path.Combine(desk.Folder, "step.s1p")
            ' This writes a one-port file with 2000 points from 10 MHz to 20 GHz in 10 MHz steps,
            ' with S11 held at 0.2 + 0i throughout.
            IO.File.WriteAllLines(file, {"# Hz S RI R 50"}.Concat(Enumerable.Range(1, 2000).Select(Function(k) (k * 10000000.0) & " 0.2 0")))
            desk.Click("Load_SnP_Click", file)
            desk.AddTest("tdr", "Z", 1, 1, 50)
            desk.Plot(0)
            Dim points = desk.Form.Chart1.Series("tdr").Points
            ' The time axis begins at -1 and steps by 0.002. The level is checked well before the
            ' edge and again from 0.2 to 2 after it, away from the transition itself.
            Assert.Equal(-1.0, points.XValues(0))
            Assert.Equal(0.002, points.XValues(1) - points.XValues(0), 6)
            Dim before = points.YValues.Where(Function(y, i) points.XValues(i) < -0.1)
            Dim after = points.YValues.Where(Function(y, i) points.XValues(i) > 0.2 And points.XValues(i) < 2)
            Assert.All(before, Sub(y) Assert.InRange(y, 49.5, 50.5))
            Assert.All(after, Sub(y) Assert.InRange(y, 70, 73))
        End Using
    End Sub

    <Fact>
    Public Sub TakeMeasurementExportsOneColumnPerTest()
        Using desk As Desk = Desk.WithPairs()
            desk.AddTest("dd", "SDD", "A", "B")
            desk.AddTest("cmrr", "CMRR", "A", "B")
            desk.AddTest("zdd", "ZDD", "A", "A")
            desk.Form.ExportData.Checked = True
            desk.Click("TakeMeasurement_click")
            ' Decibel tests share one file, while the ZDD test goes to a separate Zparam file with
            ' a time axis. Numbers are written with six decimals and an exponent.
            Dim decibels As String() = File.ReadAllLines(Assert.Single(Directory.GetFiles(desk.Folder, "Sparam_dB_four.s4p_*.csv")))
            Assert.Equal("X Values (GHz),dd (dB),cmrr (dB)", decibels(0))
            ' The CMRR column equals SDD minus SCD in dB. With the theory's values, -7.1309464 -
            ' (-26.020601) = 18.8896546.
            Assert.Equal("1.000000E-01,-7.130946E00,1.888965E01", decibels(1))
            Dim ohms As String() = File.ReadAllLines(Assert.Single(Directory.GetFiles(desk.Folder, "Zparam_Ohms_four.s4p_*.csv")))
            Assert.Equal("Time (S),zdd (Ohm)", ohms(0))
            Assert.All(ohms.Skip(1).Take(100), Sub(row) Assert.Equal(100, CDbl(row.Split(","c)(1)), 6))
        End Using
    End Sub

    <Theory>
    <InlineData("four.s4p", "SDD,A,B,-7.1309464;SCD,A,B,-26.020601;SDC,A,B,-26.020601;SCC,A,B,-6.7448433;SCD21-SDD21,A,B,-18.8896546;CMRR,A,B,18.8896546")>
    <InlineData("three.s3p", "SSD,1,P,-10.9691001;SSC,1,P,-4.9485002;CMRR2,1,P,-6.0205999;SDS,P,1,-10.9691001;SCS,P,1,-4.9485002;CMRR1,P,1,-6.0205999")>
    Public Sub MixedModeTestsCombineTheirTermsInPlotsAndMeasurements(file As String, cases As String)
        Using desk As New Desk()
            desk.Click("Load_SnP_Click", Desk.Data(file))
            ' The four-port file gets pairs A and B. The three-port file gets a single pair P on
            ' ports 2 and 3.
            If file = "four.s4p" Then desk.AddPair("A", 1, 2) : desk.AddPair("B", 3, 4) Else desk.AddPair("P", 2, 3)
            Dim tests As String()() = cases.Split(";"c).Select(Function(test) test.Split(","c)).ToArray()
            For Each test In tests
                ' The test name is also the parameter. Numeric fields become Integer so they match
                ' the port items, and pair names stay strings.
                desk.AddTest(test(0), test(0), If(IsNumeric(test(1)), CInt(test(1)), test(1)), If(IsNumeric(test(2)), CInt(test(2)), test(2)))
            Next
            desk.Form.ExportData.Checked = True
            desk.Click("TakeMeasurement_click")
            ' Row 1 of the export is the first frequency. Column row + 1 skips the X column.
            Dim measured As String() = IO.File.ReadAllLines(Directory.GetFiles(desk.Folder, "Sparam_dB_*.csv")(0))(1).Split(","c)
            For row As Integer = 0 To tests.Length - 1
                desk.Plot(row)
                Assert.Equal(CDbl(tests(row)(3)), desk.Form.Chart1.Series(tests(row)(0)).Points.YValues(0), 0.00001)
                Assert.Equal(CDbl(tests(row)(3)), CDbl(measured(row + 1)), 0.00001)
            Next
        End Using
    End Sub

    <Theory>
    <InlineData("# Hz S RI R 50", "2000000000 0.3 -0.4", 50, 0.3, -0.4)>
    <InlineData("# kHz S MA R 75", "2000000 0.5 90", 75, 0, 0.5)>
    <InlineData("# MHz S DB R 50", "2000 -20 180", 50, -0.1, 0)>
    <InlineData("# GHz S RI R 50", "2 1 0", 50, 1, 0)>
    <InlineData("# S MA R 50", "2 0.5 90", 50, 0, 0.5)>
    <InlineData("# GHz S R 75", "2 0.5 90", 75, 0, 0.5)>
    Public Sub ImportReadsEachFormatUnitAndZ0(optionLine As String, dataLine As String, z0 As Double, re As Double, im As Double)
        ' Each case writes the same 2 GHz point twice in a different unit, format and reference,
        ' and expects the frequency back as 2.0. For example, MA 0.5 at 90° reads as 0 + 0.5i, and
        ' DB -20 at 180° reads as magnitude 0.1 at 180°, which is -0.1 + 0i. A line without a unit
        ' is read as GHz, and one without a format is read like MA.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".s1p")
        IO.File.WriteAllLines(file, {"! one port", optionLine, dataLine, dataLine})
        Dim collection As New WaveformCollection, frequency As Double() = Nothing, ports As Integer, fileZ0 As Double
        Assert.Equal(WaveformErrors.NoError, ImportSnP.ImportSnPFile(file, collection, frequency, ports, fileZ0))
        Assert.Equal({1, z0, 2.0}, {ports, fileZ0, frequency(0)})
        Assert.Equal(re, collection("S1_1").Y.primaryData(0), 10)
        Assert.Equal(im, collection("S1_1").Y.secondaryData(0), 10)
    End Sub

    ' An amplifier: S21 = 0.9-0.1i forward, S12 = 0.05+0.02i back.
    <Fact>
    Public Sub ImportReadsTwoPortLinesInTouchstoneOrder()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".s2p")
        IO.File.WriteAllLines(file, {"# GHz S RI R 50", "1 0.1 0 0.9 -0.1 0.05 0.02 0.2 0", "2 0.1 0 0.9 -0.1 0.05 0.02 0.2 0"})
        Dim collection As New WaveformCollection, frequency As Double() = Nothing, ports As Integer, z0 As Double
        Assert.Equal(WaveformErrors.NoError, ImportSnP.ImportSnPFile(file, collection, frequency, ports, z0))
        ' A two-port line is read in the order S11, S21, S12, S22. So the second pair, 0.9 -0.1,
        ' lands in S2_1, and the third, 0.05 0.02, lands in S1_2.
        Assert.Equal({0.1, 0.9, 0.05, 0.2}, {collection("S1_1").Y.primaryData(0), collection("S2_1").Y.primaryData(0), collection("S1_2").Y.primaryData(0), collection("S2_2").Y.primaryData(0)})
        Assert.Equal({-0.1, 0.02}, {collection("S2_1").Y.secondaryData(1), collection("S1_2").Y.secondaryData(1)})
    End Sub

    <Fact>
    Public Sub ImportJoinsWrappedLinesAndRefusesBadFiles()
        Dim collection As New WaveformCollection, frequency As Double() = Nothing, ports As Integer, z0 As Double
        Assert.Equal(WaveformErrors.NoError, ImportSnP.ImportSnPFile(Desk.Data("four.s4p"), collection, frequency, ports, z0))
        ' Wrapped lines in four.s4p are joined into three frequencies of 16 terms each. The broken
        ' file and the text file are both refused with InvalidFileData.
        Assert.Equal({0.1, 0.2, 0.3}, frequency)
        Assert.Equal(16, collection.Count)
        Assert.Equal(0.4, collection("S4_2").Y.primaryData(2), 4)
        Assert.Equal(WaveformErrors.InvalidFileData, ImportSnP.ImportSnPFile(Desk.Data("broken.s2p"), New WaveformCollection, frequency, 0, z0))
        Assert.Equal(WaveformErrors.InvalidFileData, ImportSnP.ImportSnPFile(Desk.Data("four.txt"), New WaveformCollection, frequency, 0, z0))
    End Sub
End Class
