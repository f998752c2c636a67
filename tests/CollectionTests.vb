Imports System.IO
Imports Xunit

Public Class CollectionTests
    ''' <summary>
    ''' This returns a unique temporary path ending in the given suffix, so runs never collide.
    ''' </summary>
    Private Shared Function Scratch(name As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & name)
    End Function

    <Fact>
    Public Sub AddKeepsNamesUniqueAndAxesAndLengthsEqual()
        Dim collection As New WaveformCollection
        Assert.Equal(WaveformErrors.NoError, collection.Add(Desk.Wave("a", 0, 1, {1, 2})))
        ' A duplicate name is refused even when the data is identical.
        Assert.Equal(WaveformErrors.InvalidName, collection.Add(Desk.Wave("a", 0, 1, {1, 2})))
        ' A different step and, on the next line, a different x unit (Hz) both break the shared
        ' axis.
        Assert.Equal(WaveformErrors.XDataIncompatible, collection.Add(Desk.Wave("b", 0, 2, {1, 2})))
        Assert.Equal(WaveformErrors.XDataIncompatible, collection.Add(New Waveform(New XData("Hz", 0, 1), New YData("b", "V", {1.0, 2.0}))))
        ' Three points against two is refused. Each rejected "b" leaves nothing behind, so the
        ' valid "b" is accepted next.
        Assert.Equal("InvalidNumPoints", collection.Add(Desk.Wave("b", 0, 1, {1, 2, 3})).ToString())
        Assert.Equal(WaveformErrors.NoError, collection.Add(Desk.Wave("b", 0, 1, {3, 4})))
        Assert.Equal({"a", "b"}, collection.WaveformNames)
        Assert.Equal({3.0, 4.0}, collection(1).Y.primaryData)
        Assert.Same(collection("b"), collection.Values(1))
        ' A position past the count and an unknown name fail with different exception types.
        Assert.Throws(Of IndexOutOfRangeException)(Function() collection(2))
        Assert.Throws(Of KeyNotFoundException)(Function() collection("c"))
        Dim other As New WaveformCollection({Desk.Wave("c", 0, 1, {5, 6})})
        Assert.Equal({"a", "b", "c"}, (collection & other).WaveformNames)
        ' Joining a collection with itself would duplicate every name. The exception thrown is the
        ' one shared ErrorCodeConcat instance.
        Assert.Same(WaveformExceptions.ErrorCodeConcat, Assert.ThrowsAny(Of Exception)(Function() collection & collection))
    End Sub

    ' The files keep a decimal point under a culture that writes a decimal comma.
    <Fact>
    Public Sub CsvExportsReadBack()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim collection As New WaveformCollection
            collection.Add(Desk.Wave("S21", 0.1, 0.1, {0.5, 0.25}, {-0.5, 0.125}))
            collection.Add(Desk.Wave("V", 0.1, 0.1, {1.5, 2.5}))
            Dim file As String = Scratch(".csv")
            Assert.Equal(WaveformErrors.NoError, collection.ExportCSV(file))
            Dim imported As WaveformCollection = Nothing
            Assert.Equal(WaveformErrors.NoError, WaveformCollection.ImportCSV(file, imported))
            Assert.Equal({"S21", "V"}, imported.WaveformNames)
            ' The x units and the real/imaginary unit labels survive the round trip along with the
            ' data.
            Assert.Equal({"GHz", "Real", "Imag"}, {imported.X.Units, imported("S21").Y.primaryUnits, imported("S21").Y.secondaryUnits})
            Assert.Equal(0.1, imported.X.Delta, 10)
            Assert.Equal({-0.5, 0.125}, imported("S21").Y.secondaryData)
            Assert.Equal({1.5, 2.5}, imported("V").Y.primaryData)
            collection.ExportCSV_Mag(file)
            ' The magnitude export writes only the primary data of each waveform, in six-digit
            ' exponent form: 0.1 becomes 1.000000E-01 and 1.5 becomes 1.500000E00.
            Assert.Equal({"X Values (GHz),S21 (Real),V (V)", "1.000000E-01,5.000000E-01,1.500000E00"}, IO.File.ReadAllLines(file).Take(2))
            Assert.Equal(WaveformErrors.WaveformCollectionEmpty, New WaveformCollection().ExportCSV(Scratch(".csv")))
            ' The non-numeric cell "a" makes the import fail with InvalidFileData.
            IO.File.WriteAllText(file, "X,Y" & vbLf & "1,a")
            Assert.Equal(WaveformErrors.InvalidFileData, WaveformCollection.ImportCSV(file, imported))
        Finally
            ' The culture belongs to the thread, and AssemblyInfo runs tests one at a time.
            ' Restoring it keeps de-DE from leaking into later tests on this thread.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub TouchstoneExportsReadBackThroughTheImport()
        For Each source In {"two.s2p", "four.s4p"}
            Dim collection As New WaveformCollection, frequency As Double() = Nothing, ports As Integer, z0 As Double
            ImportSnP.ImportSnPFile(Desk.Data(source), collection, frequency, ports, z0)
            Dim file As String = Scratch(Path.GetExtension(source))
            ' Both exports write a reference of 75 ohms, which the import below must read back as
            ' z0.
            If ports = 2 Then collection.ExportS2P(file, 1, 75) Else collection.ExportS4P(file, 75)
            Dim again As New WaveformCollection
            Assert.Equal(WaveformErrors.NoError, ImportSnP.ImportSnPFile(file, again, frequency, ports, z0))
            ' The frequencies are rounded to 9 places to absorb scaling error between the written
            ' unit and the stored values.
            Assert.Equal({0.1, 0.2, 0.3}, frequency.Select(Function(f) Math.Round(f, 9)))
            Assert.Equal(75, z0)
            For Each name As String In collection.WaveformNames
                ' Samples are compared to 6 places, allowing for the precision lost in the written
                ' text.
                Assert.Equal(collection(name).Y.primaryData.Select(Function(v) Math.Round(v, 6)), again(name).Y.primaryData.Select(Function(v) Math.Round(v, 6)))
            Next
        Next
    End Sub
End Class
