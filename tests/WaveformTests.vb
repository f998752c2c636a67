Imports Xunit

Public Class WaveformTests
    ''' <summary>
    ''' The waveform starts at 0 with a step of 10 and has six samples, each equal to its x. So x
    ''' runs from 0 to 50 and interpolated y equals x.
    ''' </summary>
    Private Shared ReadOnly Ramp As Waveform = Desk.Wave("w", 0, 10, {0, 10, 20, 30, 40, 50})

    <Fact>
    Public Sub LookupInterpolationAndSliceReadTheSamples()
        Dim x, y As Double, sliced As Waveform = Nothing
        Assert.Equal(WaveformErrors.NoError, Ramp.XValueAtDiscretePoint(2, x))
        Assert.Equal(WaveformErrors.NoError, Ramp.yValueAtDiscretePointN(3, y))
        ' Index 2 gives x = 0 + 2 × 10 = 20, and index 3 gives y = 30.
        Assert.Equal({20.0, 30.0}, {x, y})
        ' x = 25 lies midway between the samples at 20 and 30, so interpolation gives 25.
        Assert.Equal(WaveformErrors.NoError, Ramp.YValueInterpolated(25, y))
        Assert.Equal(25, y, 10)
        ' Only the samples at 20, 30 and 40 fall inside 15..42, and the slice starts at the first
        ' kept x.
        Assert.Equal(WaveformErrors.NoError, Ramp.Slice(15, 42, sliced))
        Assert.Equal(20, sliced.X.Start)
        Assert.Equal({20.0, 30.0, 40.0}, sliced.Y.primaryData)
        Dim tenths As Waveform = Desk.Wave("t", 0.1, 0.1, {1, 2, 3})
        ' x is read back from the waveform, so interpolation must accept the last sample's own
        ' computed x without reporting it out of range.
        tenths.XValueAtDiscretePoint(2, x)
        Assert.Equal(WaveformErrors.NoError, tenths.YValueInterpolated(x, y))
        Assert.Equal(3, y, 10)
    End Sub

    <Fact>
    Public Sub RangesOutsideTheSamplesReturnTheirErrorCodes()
        Dim value As Double, sliced As Waveform = Nothing
        Assert.Equal(WaveformErrors.OutOfRange, Ramp.XValueAtDiscretePoint(6, value))
        Assert.Equal(WaveformErrors.OutOfRange, Ramp.yValueAtDiscretePointN(-1, value))
        Assert.Equal(WaveformErrors.OutOfRange, Ramp.YValueInterpolated(51, value))
        ' Double bounds are checked as x values and Integer bounds as indices, and each check has
        ' its own error code.
        Assert.Equal(WaveformErrors.XMinOutofRange, Ramp.Slice(-1, 10, sliced))
        Assert.Equal(WaveformErrors.XMaxOutofRange, Ramp.YMin(0.0, 60.0, value))
        Assert.Equal(WaveformErrors.XMinGreaterXMax, Ramp.YMax(30.0, 20.0, value))
        Assert.Equal(WaveformErrors.IndexMinOutofRange, Ramp.YAverage(-1, 2, value))
        Assert.Equal(WaveformErrors.IndexMaxOutofRange, Ramp.YAverage(0, 6, value))
        Assert.Equal(WaveformErrors.IndexMinGreaterIndexMax, Ramp.YAverage(3, 2, value))
    End Sub

    <Fact>
    Public Sub MinimumMaximumAndAverageOverloads()
        Dim wfm As Waveform = Desk.Wave("w", 0, 1, {3, 1, 4, 1, 5, 9, 2, 6})
        Dim value As Double, index As Integer
        wfm.YMin(value) : Assert.Equal(1, value)
        wfm.YMax(index, value) : Assert.Equal({5.0, 9.0}, {index, value})
        wfm.YMax(0.0, 4.0, value) : Assert.Equal(5, value)
        wfm.YMin(2.0, 7.0, value) : Assert.Equal(1, value)
        ' The range x 2..7 leaves out the 1 at index 1, so the minimum is reported at index 3.
        wfm.YMin(2.0, 7.0, index, value) : Assert.Equal({3.0, 1.0}, {index, value})
        wfm.YMax(3.0, 3.0, index, value) : Assert.Equal({3.0, 1.0}, {index, value})
        wfm.YAverage(value) : Assert.Equal(3.875, value)
        ' Double bounds average the samples at x 1..3: (1 + 4 + 1) / 3 = 2. Integer bounds average
        ' indices 4..5: (5 + 9) / 2 = 7.
        wfm.YAverage(1.0, 3.0, value) : Assert.Equal(2, value)
        wfm.YAverage(4, 5, value) : Assert.Equal(7, value)
    End Sub

    <Fact>
    Public Sub ArithmeticIsComplexSampleBySample()
        ' The last array is the imaginary part, so a = 1 + 2i and b = 3 + 4i.
        Dim a As Waveform = Desk.Wave("a", 0, 1, {1}, {2})
        Dim b As Waveform = Desk.Wave("b", 0, 1, {3}, {4})
        Dim check = Sub(w As Waveform, re As Double, im As Double)
                        Assert.Equal(re, w.Y.primaryData(0), 10)
                        Assert.Equal(im, w.Y.secondaryData(0), 10)
                    End Sub
        check(a + b, 4, 6)
        check(a - b, -2, -2)
        ' (1 + 2i)(3 + 4i) = 3 + 10i + 8i² = -5 + 10i.
        check(a * b, -5, 10)
        ' (1 + 2i)/(1 + i) = (1 + 2i)(1 − i)/2 = (3 + i)/2.
        check(a / Desk.Wave("c", 0, 1, {1}, {1}), 1.5, 0.5)
        check(2 / Desk.Wave("c", 0, 1, {1}, {1}), 1, -1)
        check(a * 2, 2, 4)
        check(a / 4, 0.25, 0.5)
        ' A scalar is added to the real part only, while scalar multiplication and division scale
        ' both parts.
        check(a + 1, 2, 2)
        check(b \ 0, 2, 1)
        ' (2 + i)² = 3 + 4i, so the square root is 2 + i. The square root of -4 below gives 2i.
        check(b ^ 0.5, 2, 1)
        check(Desk.Wave("n", 0, 1, {-4}, {0}) ^ 0.5, 0, 2)
        Assert.Equal({4.0, 3.0}, (5 - Desk.Wave("r", 0, 1, {1, 2})).Y.primaryData)
        Assert.Equal({10.0, 100.0}, (10 ^ Desk.Wave("r", 0, 1, {1, 2})).Y.primaryData)
        ' On complex samples the exponent 0.5 works, but 2 throws.
        Assert.Throws(Of NotImplementedException)(Function() b ^ 2)
        ' The x starts, 0 and 1, differ. The thrown object is the shared XDataIncompatible
        ' instance.
        Assert.Same(WaveformExceptions.XDataIncompatible, Assert.ThrowsAny(Of Exception)(Function() a + Desk.Wave("d", 1, 1, {1}, {1})))
    End Sub

    <Fact>
    Public Sub ConcatenationAppendsTheSecondWaveform()
        ' The result keeps the first waveform's start of 5 and step of 1, and the second
        ' waveform's start of 0 is dropped.
        Dim joined As Waveform = Desk.Wave("a", 5, 1, {1, 2, 3}) & Desk.Wave("b", 0, 1, {4, 5})
        Assert.Equal({1.0, 2.0, 3.0, 4.0, 5.0}, joined.Y.primaryData)
        Assert.Equal({5.0, 1.0}, {joined.X.Start, joined.X.Delta})
        Assert.ThrowsAny(Of Exception)(Function() Desk.Wave("a", 0, 1, {1}) & Desk.Wave("b", 0, 2, {1}))
    End Sub

    <Fact>
    Public Sub ComparisonsHoldForEverySample()
        Dim low As Waveform = Desk.Wave("a", 0, 1, {1, 2})
        Dim high As Waveform = Desk.Wave("a", 0, 1, {2, 3})
        ' A comparison holds only when it holds for every pair of matching samples, here 1 < 2 and
        ' 2 < 3.
        Assert.True(low < high And low <= high And high > low And high >= low)
        Assert.False(low > high Or low >= high)
        Assert.True(0 < low And low < 3 And 3 > low And high > 1 And 1 <= low And low <= 2 And 3 >= high And high >= 2)
        Assert.False(2 < low)
        Assert.True(low = Desk.Wave("a", 0, 1, {1, 2}))
        Assert.True(low <> high)
        Dim otherUnits As New Waveform(New XData("Hz", 0, 1), New YData("a", "V", {2.0, 3.0}))
        ' The values 2 and 3 exceed low's samples, yet the comparison is false with these units.
        Assert.False(low < otherUnits)
    End Sub

    <Fact>
    Public Sub MagnitudeAndPhaseOfComplexSamples()
        Dim wfm As Waveform = Desk.Wave("w", 0, 1, {0.1, 0, -1}, {0, 1, 0})
        ' Magnitude is in dB: 20 log10(0.1) = -20, and |i| = |-1| = 1 gives 0.
        Assert.Equal({-20.0, 0.0, 0.0}, wfm.Magnitude.Y.primaryData.Select(Function(v) Math.Round(v, 10)))
        Assert.Equal({0.0, Math.PI / 2, Math.PI}, wfm.Phase.Y.primaryData)
        Assert.Equal({0.0, 90.0, 180.0}, wfm.PhaseDeg.Y.primaryData)
        Dim logMag As Waveform = wfm.LogMagPhase(False)
        Assert.Equal({"dB", "Deg"}, {logMag.Y.primaryUnits, logMag.Y.secondaryUnits})
        Assert.Equal(180, logMag.Y.secondaryData(2))
        Dim turning As Waveform = Desk.Wave("t", 0, 1, {Math.Cos(170 * Math.PI / 180), Math.Cos(-170 * Math.PI / 180)}, {Math.Sin(170 * Math.PI / 180), Math.Sin(-170 * Math.PI / 180)})
        ' The phases 170° and -170° are 20° apart across the wrap, so the second unwraps to -170 +
        ' 360 = 190.
        Assert.Equal(190, turning.UnwrappedPhase.Y.primaryData(1), 8)
        Dim real As Waveform = Desk.Wave("r", 0, 1, {1})
        ' A real waveform returns itself as its magnitude, the same instance.
        Assert.Same(real, real.Magnitude)
        Assert.Equal("Can't perform this operation on the non-complex waveform r.", Assert.ThrowsAny(Of Exception)(Function() real.Phase).Message)
    End Sub
End Class
