Imports ILNumerics
Imports Xunit

''' <summary>
''' Tests the WaveformSI routines on small hand-made waveforms. Inputs come from Edge (volts every
''' 10 ps from time 0) or Desk.Wave (a GHz axis). Each routine returns a WaveformErrors code and
''' hands its output back through a ByRef argument. Tests check the NoError result against values
''' traced from the input, then the code returned for an input out of range.
''' </summary>
Public Class SignalTests
    Private Shared Function Edge(name As String, ParamArray volts As Double()) As Waveform
        ' The step of 0.00000000001 s is 10 ps, so sample k sits at k·10 ps.
        Return New Waveform(New XData("S", 0, 0.00000000001), New YData(name, "V", volts))
    End Function

    <Fact>
    Public Sub GenerateStepRisesFromTenToNinetyPercentInTheRiseTime()
        ' A one-element array is passed in and replaced by the generated step.
        Dim stepArray As ILArray(Of Double) = New Double(0) {}
        Assert.Equal(WaveformErrors.NoError, WaveformSI.GenerateStep(0.000000000001, -0.0000000001, 0.0000000001, 0.4, 1, 1, 0, 0.00000000002, stepArray))
        ' From -100 ps to 100 ps in 1 ps steps gives 201 points, with t = 0 at index 100.
        Assert.Equal(201, stepArray.Length)
        ' With a 0.4 swing and a 20 ps rise, index 100 sits at the half level 0.2. Indexes 90 and
        ' 110, at ±10 ps, sit at 10% and 90% (0.04 and 0.36).
        Assert.Equal({0.04, 0.2, 0.36}, {stepArray.GetValue(90), stepArray.GetValue(100), stepArray.GetValue(110)}.Select(Function(v) Math.Round(v, 10)))
        Assert.Equal(WaveformErrors.PercentOutOfRange, WaveformSI.GenerateStep(0.000000000001, 0, 0.0000000001, 0.4, 1, 1, 0, 0.00000000002, stepArray, 10, 90))
    End Sub

    <Fact>
    Public Sub PaddingPointsAppendsTheMeanOfTheLastTen()
        Dim padded As ILArray(Of Double) = New Double(0) {}
        ' Twenty samples padded by 5 give 25. The pad value is the mean of 11 to 20, which is
        ' 15.5.
        Assert.Equal(WaveformErrors.NoError, WaveformSI.PaddingPoints(Enumerable.Range(1, 20).Select(Function(i) CDbl(i)).ToArray(), 5, padded))
        Assert.Equal(25, padded.Length)
        Assert.Equal(15.5, padded.GetValue(24))
        Assert.Equal(WaveformErrors.InvalidNumPoints, WaveformSI.PaddingPoints(New Double() {1}, -1, padded))
    End Sub

    ' A constant reflection of 0.2 comes back as a step of rho from -0.1 to 0.1 at t = 0 (the
    ' transform leaves out the DC bin), which a 100-ohm system shows as 81.8 to 122.2 ohms.
    <Fact>
    Public Sub TimeDomainReflectionInOhms()
        Dim reflection As New Waveform(New XData("GHz", 0.01, 0.01), New YData("S11", "Real", Enumerable.Repeat(0.2, 2000).ToArray(), "Imag", New Double(1999) {}))
        Dim dt As Double = 0.000000000002, result As Waveform = Nothing
        Assert.Equal(WaveformErrors.NoError, WaveformSI.SDomainToTimeReflected(reflection, dt, 0.00000000005, -0.000000002, 0.000000002, -0.000000001, 0.000000049, TimeReturnType.Ohms, "T11", 90, 10, result))
        Assert.Equal({"Ohms", "S"}, {result.Y.primaryUnits, result.X.Units})
        ' In a 100-ohm system, Z = 100·(1 + rho)/(1 − rho). So rho -0.1 gives 81.8 and rho 0.1
        ' gives 122.2, and the ranges allow some ripple around each.
        Assert.InRange(result.Y.primaryData(0), 81, 83)
        Assert.InRange(result.Y.primaryData(750), 121, 123.5)
        Dim coarse As New Waveform(New XData("GHz", 1, 1), New YData("S11", "Real", {0.2, 0.2}, "Imag", {0.0, 0.0}))
        ' Two points 1 GHz apart are too few for the window, and the call returns
        ' WindowNumPointsLow.
        Assert.Equal(WaveformErrors.WindowNumPointsLow, WaveformSI.SDomainToTimeReflected(coarse, dt, 0.00000000005, -0.000000002, 0.000000002, -0.000000001, 0.000000001, TimeReturnType.Rho, "T11", 90, 10, result))
        ' The same call with the two percent arguments swapped to 10, 90 returns
        ' PercentOutOfRange.
        Assert.Equal(WaveformErrors.PercentOutOfRange, WaveformSI.SDomainToTimeReflected(reflection, dt, 0.00000000005, -0.000000002, 0.000000002, -0.000000001, 0.000000049, TimeReturnType.Rho, "T11", 10, 90, result))
    End Sub

    <Fact>
    Public Sub VoltsToOhmsPinsTheReferenceRegionToTheSystemImpedance()
        Dim corrected As Waveform = Nothing
        Assert.Equal(WaveformErrors.NoError, WaveformSI.volts_to_ohms(Edge("v", -0.1, -0.1, -0.1, 0.1, 0.1, 0.1), 3, corrected))
        ' The first three samples are the reference region and map to 100 ohms. The later 0.1 V
        ' level maps to 142.873176.
        Assert.Equal({100.0, 100.0, 100.0, 142.873176, 142.873176, 142.873176}, corrected.Y.primaryData.Select(Function(v) Math.Round(v, 6)))
    End Sub

    <Fact>
    Public Sub BalancedDataCombinesTheFourTerms()
        Dim collection As New WaveformCollection, frequency As Double() = Nothing, ports As Integer, z0 As Double
        ImportSnP.ImportSnPFile(Desk.Data("four.s4p"), collection, frequency, ports, z0)
        Dim result As Waveform = Nothing
        Assert.Equal(WaveformErrors.NoError, WaveformSI.CalcBalancedData(collection, {1, 2, 3, 4}, BalMeasurement.Sdd21, FrequencyReturnType.LogMagDegrees, "SDD21", result))
        Assert.Equal({"dB", "Angle"}, {result.Y.primaryUnits, result.Y.secondaryUnits})
        Assert.Equal(-7.1309464, result.Y.primaryData(0), 6)
        Assert.Equal(WaveformErrors.NoError, WaveformSI.CalcBalancedData(collection, {1, 2, 3, 4}, BalMeasurement.Scd21, FrequencyReturnType.RealImag, "SCD21", result))
        Assert.Equal(0.05, result.Y.primaryData(0), 4)
        ' Balanced data needs four ports, so three are refused, and port 5 is not in the
        ' collection.
        Assert.Equal(WaveformErrors.InvalidNumBalancedPorts, WaveformSI.CalcBalancedData(collection, {1, 2, 3}, BalMeasurement.Sdd21, FrequencyReturnType.RealImag, "x", result))
        Assert.Equal(WaveformErrors.PortDoesNotExist, WaveformSI.CalcBalancedData(collection, {1, 2, 3, 5}, BalMeasurement.Sdd21, FrequencyReturnType.RealImag, "x", result))
        ' 32 distinct values means no two BalMeasurement names share a value.
        Assert.Equal(32, [Enum].GetValues(GetType(BalMeasurement)).Cast(Of Integer)().Distinct().Count())
    End Sub

    ' A phase falling 36 degrees every 100 MHz is a delay of 1 ns.
    <Fact>
    Public Sub GroupDelayIsTheFallingPhaseSlope()
        ' The degree steps are converted to radians and turned into unit phasors 100 MHz apart.
        ' 36° is 0.1 of a cycle, and 0.1 / 100 MHz = 1 ns.
        Dim degrees As Double() = Enumerable.Range(0, 5).Select(Function(k) -36.0 * k * Math.PI / 180).ToArray()
        Dim wfm As Waveform = Desk.Wave("S21", 1, 0.1, degrees.Select(Function(p) Math.Cos(p)).ToArray(), degrees.Select(Function(p) Math.Sin(p)).ToArray())
        Dim result As Waveform = Nothing, delay As Double
        Assert.Equal(WaveformErrors.NoError, WaveformSI.GroupDelay(wfm, result))
        Assert.Equal("ns", result.Y.primaryUnits)
        Assert.All(result.Y.primaryData, Sub(d) Assert.Equal(1, d, 8))
        Assert.Equal(WaveformErrors.NoError, WaveformSI.GroupDelayPoint(wfm, delay))
        Assert.Equal(1, delay, 8)
        ' Two points give no slope to take, so GroupDelay returns InvalidNumPoints. A THz axis is
        ' refused by GroupDelayPoint.
        Assert.Equal(WaveformErrors.InvalidNumPoints, WaveformSI.GroupDelay(Desk.Wave("v", 1, 0.1, {1, 2}), result))
        Assert.Equal(WaveformErrors.XDataIncompatible, WaveformSI.GroupDelayPoint(New Waveform(New XData("THz", 1, 0.1), wfm.Y), delay))
    End Sub

    ' A phase in degrees falling 5.4 degrees every 10 MHz is a delay of 1.5 ns.
    <Fact>
    Public Sub GroupDelayKeepsTheAxisOfItsInputAndLeavesTheInputAlone()
        Dim degrees As Double() = Enumerable.Range(0, 4).Select(Function(k) -5.4 * k).ToArray()
        ' A "Deg" wave is read as phase directly. 5.4/360 = 0.015 of a cycle per 10 MHz, which
        ' gives 1.5 ns.
        Dim wfm As New Waveform(New XData("GHz", 0.01, 0.01), New YData("S21", "Deg", degrees.ToArray()))
        Dim result As Waveform = Nothing, delay As Double
        Assert.Equal(WaveformErrors.NoError, WaveformSI.GroupDelay(wfm, result))
        Assert.Equal(WaveformErrors.NoError, WaveformSI.GroupDelayPoint(wfm, delay))
        Assert.Equal({"GHz", "0.01", "0.01"}, {result.X.Units, CStr(result.X.Start), CStr(result.X.Delta)})
        Assert.All(result.Y.primaryData.Concat({delay}), Sub(d) Assert.Equal(1.5, d, 8))
        Assert.Equal({0.01, 0.01}, {wfm.X.Start, wfm.X.Delta})
        Assert.Equal(degrees, wfm.Y.primaryData)
    End Sub

    <Fact>
    Public Sub CentralMovingAverageAveragesTheSamplesAroundEachPoint()
        Dim result As Waveform = Nothing
        Dim ramp As Waveform = Desk.Wave("r", 0, 1, Enumerable.Range(1, 12).Select(Function(i) CDbl(i)).ToArray())
        Assert.Equal(WaveformErrors.NoError, WaveformSI.CentralMovingAverage(ramp, 4, result))
        ' A width of 4 is reported as 3 in the name. Interior points average i−1, i and i+1 back
        ' to i. The ends average only the samples present: (1+2)/2 = 1.5 and (11+12)/2 = 11.5.
        Assert.Equal("r AVE 3", result.Y.name)
        Assert.Equal({1.5, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 11.5}, result.Y.primaryData)
        Assert.Equal(WaveformErrors.Complex, WaveformSI.CentralMovingAverage(Desk.Wave("c", 0, 1, {1}, {1}), 3, result))
        Assert.Equal(WaveformErrors.WidthMustBePositive, WaveformSI.CentralMovingAverage(ramp, 0, result))
        Assert.Equal(WaveformErrors.WidthTooLarge, WaveformSI.CentralMovingAverage(ramp, 5, result))
    End Sub

    ' Five samples and a three-tap filter (its zero taps trimmed) give 7, 3 and 5 values.
    <Fact>
    Public Sub ConvolveReturnsTheLengthOfEachMode()
        Dim data As Double() = {1, 2, 3, 4, 5}, filter As Double() = {0, 0.25, 0.5, 0.25, 0}, result As Double() = Nothing
        Assert.Equal(WaveformErrors.NoError, WaveformSI.Convolve(data, filter, FilterMode.Full, result))
        Assert.Equal({0.75, 1.25, 2, 3, 4, 4.75, 5}, result)
        WaveformSI.Convolve(data, filter, FilterMode.Valid, result)
        ' Valid keeps only outputs where the trimmed filter 0.25, 0.5, 0.25 fits whole, for
        ' example 0.25·1 + 0.5·2 + 0.25·3 = 2.
        Assert.Equal({2.0, 3.0, 4.0}, result)
        Dim smoothed As Waveform = Nothing
        Assert.Equal(WaveformErrors.NoError, WaveformSI.Convolve(Desk.Wave("d", 0, 1, data), filter, FilterMode.Same, smoothed))
        ' Same keeps the input's five points. Its interior matches Valid, and its ends are 1.25
        ' and 4.75.
        Assert.Equal({1.25, 2, 3, 4, 4.75}, smoothed.Y.primaryData)
        Assert.Equal(WaveformErrors.Complex, WaveformSI.Convolve(Desk.Wave("c", 0, 1, {1}, {1}), filter, FilterMode.Same, smoothed))
    End Sub

    <Fact>
    Public Sub EdgeTimesAndSkewAreInterpolatedBetweenSamples()
        Dim time As Double
        Assert.Equal(WaveformErrors.NoError, WaveformSI.TDTVoltTime(Edge("up", 0, 0.1, 0.3, 0.4, 0.4), time, 0.2))
        ' 0.2 V lies halfway between 0.1 at 10 ps and 0.3 at 20 ps, so the crossing is 15 ps.
        Assert.Equal(0.000000000015, time, 15)
        Assert.Equal(WaveformErrors.NoError, WaveformSI.TDTPercentTime(Edge("down", 0.4, 0.3, 0.1, 0, 0), time))
        ' The falling edge passes 0.2 V between the same two samples, again at 15 ps.
        Assert.Equal(0.000000000015, time, 15)
        Dim skew As Double
        Assert.Equal(WaveformErrors.NoError, WaveformSI.CalcTDTSkew(Edge("late", 0, 0, 0.1, 0.3, 0.4), Edge("up", 0, 0.1, 0.3, 0.4, 0.4), skew))
        ' "late" is "up" delayed by one sample, so the skew is 10 ps.
        Assert.Equal(0.00000000001, skew, 15)
        Assert.Equal(WaveformErrors.PercentOutOfRange, WaveformSI.TDTPercentTime(Edge("up", 0, 0.4), time, 100))
        ' 100 percent and 6 V on a 0.4 V edge are both refused, each with its own code.
        Assert.Equal(WaveformErrors.VoltageTooLarge, WaveformSI.TDTVoltTime(Edge("up", 0, 0.4), time, 6))
    End Sub

    ' A 0 to 1 V ramp never reaches 2 V.
    <Fact>
    Public Sub AVoltageThatIsNeverCrossedIsOutOfRangeWithNoTime()
        Dim time As Double
        Assert.Equal(WaveformErrors.OutOfRange, WaveformSI.TDTVoltTime(Edge("ramp", 0, 0.5, 1), time, 2))
        ' No crossing leaves the time as NaN as well as returning OutOfRange.
        Assert.Equal(Double.NaN, time)
    End Sub

    ' A measured step of half the calibration step is S = 0.5 at every frequency.
    <Fact>
    Public Sub CalcSParameterDividesTheMeasuredByTheCalibrationSpectrum()
        ' A smooth 0 to 1 step centered at sample 100. Its step is reset to 1 ps before the scaled
        ' copy is made.
        Dim calibration As Waveform = Edge("cal", Enumerable.Range(0, 200).Select(Function(i) 1 / (1 + Math.Exp(-(i - 100) / 5.0))).ToArray())
        calibration.X.Delta = 0.000000000001
        Dim measured As Waveform = 0.5 * calibration
        Dim result As Waveform = Nothing
        Assert.Equal(WaveformErrors.NoError, WaveformSI.CalcSParameter(measured, calibration, 50000000000.0, 100, "S21", result))
        Assert.Equal(100, result.NumberPoints)
        Assert.Equal(result.X.Start, result.X.Delta)
        ' 100 points up to 50 GHz makes the spacing about 500 MHz. The first point is one step
        ' above zero, so Start equals Delta.
        Assert.InRange(result.X.Delta, 499000000.0, 500000000.0)
        Assert.All(result.Y.primaryData, Sub(re) Assert.Equal(0.5, re, 8))
        Assert.All(result.Y.secondaryData, Sub(im) Assert.Equal(0, im, 8))
        ' A calibration of another length or step is refused, and so is asking for only 10 points
        ' from these samples.
        Assert.Equal(WaveformErrors.XDataIncompatible, WaveformSI.CalcSParameter(measured, Edge("cal", 0, 1), 50000000000.0, 100, "S21", result))
        Assert.Equal(WaveformErrors.XDataIncompatible, WaveformSI.CalcSParameter(measured, calibration, 50000000000.0, 10, "S21", result))
        ' The measured step has 200 samples, and NormalizeStep refuses 201 points.
        Assert.Equal(WaveformErrors.InvalidNumPoints, WaveformSI.NormalizeStep(measured, 201, result))
    End Sub
End Class
