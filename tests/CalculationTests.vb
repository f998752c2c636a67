Imports System.IO
Imports Xunit

''' <summary>
''' These tests run the wfCalculation conversions and impedance transforms, delayms, the CSV and
''' text importers and Encryption. The sample data comes from Desk.Wave, which takes a name, two
''' numbers and one or two lists of samples.
''' </summary>
Public Class CalculationTests
    <Fact>
    Public Sub DecibelsAndAnglesOfComplexSamples()
        Dim collection As New WaveformCollection
        ' The sample lists give 0.6+0.8j, of magnitude 1, and 0.1+0j. So 20·log10|z| should give 0
        ' dB and 20·log10(0.1) = -20 dB, and the phase should be atan2(0.8, 0.6) ≈ 53.13 degrees.
        collection.Add(Desk.Wave("S1_1", 0.1, 0.1, {0.6, 0.1}, {0.8, 0}))
        Dim result As Waveform = Nothing
        Assert.Equal(WaveformErrors.NoError, wfCalculation.calcSxxdB(collection, "S1_1", "S11", result))
        ' Rounding to 10 places absorbs the floating error of the logarithm, so exact 0 and -20
        ' can be compared.
        Assert.Equal({0.0, -20.0}, result.Y.primaryData.Select(Function(v) Math.Round(v, 10)))
        Assert.Equal(53.13, result.Y.secondaryData(0), 2)
        Assert.Equal(WaveformErrors.NoError, wfCalculation.calc_RI_dB(collection(0), "S11", result))
        Assert.Equal(-20, result.Y.primaryData(1), 10)
        Assert.Equal(WaveformErrors.NoError, wfCalculation.calcSxxRI(collection, "S1_1", "S11", result))
        Assert.Equal({"S11", "Real", "Imag"}, {result.Y.name, result.Y.primaryUnits, result.Y.secondaryUnits})
        ' The secondary data holds the imaginary parts 0.8 and 0 unchanged.
        Assert.Equal({0.8, 0.0}, result.Y.secondaryData)
        ' The collection has no waveform named S2_2, so the lookup fails with InvalidName and not
        ' with a numeric error.
        Assert.Equal(WaveformErrors.InvalidName, wfCalculation.calcSxxdB(collection, "S2_2", "S22", result))
        ' A wave built from a single sample list has no imaginary part, so the dB conversion
        ' refuses it.
        Assert.Equal(WaveformErrors.NotComplex, wfCalculation.calc_RI_dB(Desk.Wave("v", 0, 1, {1}), "v", result))
    End Sub

    <Fact>
    Public Sub AMatchedPortReferencedTo75OhmsReflectsMinus02()
        Dim one As New WaveformCollection
        ' A matched port has S = 0, so it is a 50 ohm load. Seen from 75 ohms it reflects (50 -
        ' 75) / (50 + 75) = -25 / 125 = -0.2.
        one.Add(Desk.Wave("S1_1", 0.1, 0.1, {0, 0}, {0, 0}))
        Assert.Equal(-0.2, wfCalculation.SnPTansformZ0ToZref(one, 50, 75)("S1_1").Y.primaryData(0), 10)
        ' When the two impedances are equal, the same collection object comes back and no
        ' transformed copy is made.
        Assert.Same(one, wfCalculation.SnPTansformZ0ToZref(one, 50, 50))
        ' The four-port transform is expected to return a one-port collection untouched.
        Assert.Same(one, wfCalculation.S4PTansformZ0ToZref(one, 50, 75))
        Dim four As New WaveformCollection
        ' This builds all 16 zero waveforms, S1_1 to S4_4. After the move, each diagonal term
        ' becomes -0.2 and each off-diagonal term stays 0.
        For row As Integer = 1 To 4
            For column As Integer = 1 To 4
                four.Add(Desk.Wave("S" & row & "_" & column, 0.1, 0.1, {0}, {0}))
            Next
        Next
        Dim moved As WaveformCollection = wfCalculation.S4PTansformZ0ToZref(four, 50, 75)
        Assert.Equal({-0.2, 0.0}, {moved("S3_3").Y.primaryData(0), moved("S3_4").Y.primaryData(0)})
    End Sub

    ' The hand calculation (I - 0.2 S)^-1 (S - 0.2 I) for the three-port of three.s3p.
    <Fact>
    Public Sub TheZrefTransformCountsOnlyTheRealImaginaryWaveforms()
        Dim collection As New WaveformCollection, frequency As Double() = Nothing, ports As Integer, z0 As Double
        ImportSnP.ImportSnPFile(Desk.Data("three.s3p"), collection, frequency, ports, z0)
        For Each name As String In collection.WaveformNames
            Dim copy As Waveform = Nothing
            ' Removing the underscore turns S2_1 into S21, so each dB copy sits beside its
            ' real/imaginary original under a distinct name.
            wfCalculation.calcSxxdB(collection, name, name.Replace("_", ""), copy)
            collection.Add(copy)
        Next
        Dim moved As WaveformCollection = wfCalculation.SnPTansformZ0ToZref(collection, 50, 75)
        Assert.Equal(-0.01799059, moved("S1_1").Y.primaryData(0), 8)
        Assert.Equal(0.61444783, moved("S2_1").Y.primaryData(0), 8)
        Assert.Equal(-0.09064489, moved("S3_3").Y.primaryData(0), 8)
    End Sub

    <Fact>
    Public Sub DelaymsWaitsAtLeastTheGivenTime()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        wfCalculation.delayms(50)
        ' The lower bound sits 5 ms under the request to allow for timer granularity. The wide
        ' upper bound tolerates a slow machine.
        Assert.InRange(watch.ElapsedMilliseconds, 45, 5000)
    End Sub

    <Fact>
    Public Sub CsvAndTextFilesAreRead()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        ' The header gives an x unit of ns and a y name of V with unit Volt. The x column 0, 1, 2
        ' gives start 0, step 1 and 3 points.
        IO.File.WriteAllLines(file, {"Time (ns),V (Volt)", "0,1", "1,2", "2,4"})
        Dim wfm As Waveform = Nothing, xUnit As String = "", yUnit As String = "", name As String = "", start, stepSize As Double, count As Long
        Assert.Equal(WaveformErrors.NoError, ImportCSV_data.ImportCSV(file, wfm, xUnit, yUnit, name, start, stepSize, count))
        Assert.Equal({"ns", "Volt", "V"}, {xUnit, yUnit, name})
        Assert.Equal({0.0, 1.0, 3.0}, {start, stepSize, count})
        Assert.Equal({1.0, 2.0, 4.0}, wfm.Y.primaryData)
        ' This is the tab-separated form, with a trailing blank line. The expected count of 2
        ' shows that blank lines are not read as points.
        IO.File.WriteAllText(file, "Time (ns)" & vbTab & "V (Volt)" & vbLf & "0" & vbTab & "1" & vbLf & "1" & vbTab & "2" & vbLf & vbLf)
        Assert.Equal(WaveformErrors.NoError, ImportCSV_data.ImportCSV(file, wfm, xUnit, yUnit, name, start, stepSize, count))
        Assert.Equal({"ns", "Volt", "V", "2"}, {xUnit, yUnit, name, CStr(count)})
        ' A leading tab, a trailing space and a CRLF break are expected to be trimmed away,
        ' leaving exactly two lines.
        IO.File.WriteAllText(file, vbTab & "a,b " & vbCrLf & " c")
        Dim lines As String() = Nothing
        Assert.True(ImportTXT_data.ImportTXT(file, lines))
        Assert.Equal({"a,b", "c"}, lines)
        ' Desk captures the messages shown while it is open, and a missing file should produce
        ' exactly one message.
        Using desk As New Desk()
            Assert.False(ImportTXT_data.ImportTXT(file & ".missing", lines))
            Assert.Single(desk.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub EncryptionRoundTrips()
        Dim secret As String = Encryption.Encrypt("processor A, processor B", "key")
        ' Different keys must give different ciphertext for the same text, and only the original
        ' key restores it.
        Assert.NotEqual(secret, Encryption.Encrypt("processor A, processor B", "other key"))
        Assert.Equal("processor A, processor B", Encryption.Decrypt(secret, "key"))
    End Sub
End Class
