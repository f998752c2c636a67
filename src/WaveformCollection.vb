Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Specialized

''' <summary>
''' Represents a collection of one or more <see cref="Waveform">waveforms</see>. There are no restrictions for the y-data or
''' main data in a collection, as long as the names are all unique.
''' </summary>
''' <remarks>This class derives from <see cref="OrderedDictionary"/>. As such, waveforms in a collection can be accessed via its
''' name or index (integer), starting from zero.</remarks>
Public Class WaveformCollection
    Inherits OrderedDictionary
    ''' <summary>
    ''' Creates an empty waveform collection.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a waveform collection using the passed array of waveforms.
    ''' </summary>
    ''' <param name="wfms">Waveforms to be included in the collection.</param>
    Public Sub New(ByVal wfms() As Waveform)
        ' Entries are stored through the ITEM setter rather than Add, so no x-axis or point-count
        ' check is made here; a later waveform with a name already present replaces the earlier
        ' one and keeps its position.
        MyBase.New(capacity:=wfms.Length)
        For Each wfm As Waveform In wfms
            Me.ITEM(wfm.Y.name) = wfm
        Next
    End Sub



    ''' <summary>
    ''' Waveform collection cleanup.
    ''' </summary>
    Public Shadows Sub Dispose()
        MyBase.Finalize()
    End Sub
    ''' <summary>
    ''' Adds a waveform to the collection.
    ''' </summary>
    ''' <param name="wfm">Waveform to be added to the collection.</param>
    ''' <returns><see cref="WaveformErrors"/>.NoError (= 0) if waveform successfully added, error code otherwise.</returns>
    ''' <remarks>The waveform can't be added if:
    ''' <list type="bullet">
    ''' <item><see cref="WaveformErrors.InvalidName">InvalidName</see> if a waveform with same name is already present.</item>
    ''' <item><see cref="WaveformErrors.XDataIncompatible"/> if x-data (start, delta or units) is not the same as the waveforms already in the collection.</item>
    ''' <item><see cref="WaveformErrors.InvalidNumPoints"/> if number of points is not the same as the other waveforms (the passed waveform can still be added to a different collection later).</item>
    ''' </list>
    ''' </remarks>
    Public Function Add(ByVal wfm As Waveform) As WaveformErrors
        ' Checks are made in a fixed order (name, then x-axis, then point count), so a waveform
        ' failing several of them reports only the first.
        If Contains(wfm.Y.name) Then Return WaveformErrors.InvalidName
        ' The first waveform is accepted unconditionally and becomes item 0, which X and
        ' NumberPoints read as the reference for every later Add.
        If Count = 0 Then
            MyBase.Add(wfm.Y.name, wfm)
            Return WaveformErrors.NoError
        End If
        ' Delta and Start must each lie within a relative 1e-5 band around the incoming values:
        ' for an incoming delta of 1e-9, anything from 0.99999e-9 to 1.00001e-9 passes. A Start of
        ' 0 leaves a zero-width band, so it must match exactly, and -2 and 2 differ. Units are
        ' compared ordinally and case-sensitively, so "Hz" and "hz" are rejected.
        If X.Delta < wfm.X.Delta - Math.Abs(wfm.X.Delta) * 0.00001 OrElse X.Delta > wfm.X.Delta + Math.Abs(wfm.X.Delta) * 0.00001 OrElse
        X.Start < wfm.X.Start - Math.Abs(wfm.X.Start) * 0.00001 OrElse X.Start > wfm.X.Start + Math.Abs(wfm.X.Start) * 0.00001 OrElse
        Not String.Equals(X.Units, wfm.X.Units) Then Return WaveformErrors.XDataIncompatible
        If Not NumberPoints = wfm.NumberPoints Then Return WaveformErrors.InvalidNumPoints
        ' Appending at the end keeps index order equal to insertion order, which the exports rely
        ' on for column and S-parameter order.
        MyBase.Add(wfm.Y.name, wfm)
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Concatenates two waveform collections, producing an entirely new collection. Name conflicts are not allowed in the final collection.
    ''' </summary>
    ''' <param name="collection1">First waveform collection to be concatenated.</param>
    ''' <param name="collection2">Second waveform collection to be concatenated.</param>
    ''' <returns>New waveform collection holding the waveforms of collection1 followed by those of collection2, if no overlap between waveform names exists in both collections, otherwise an error is thrown.</returns>
    ''' <remarks>An error is thrown if a waveform in <paramref name="collection1"/> shares the same name as a waveform in <paramref name="collection2"/>.</remarks>
    Public Overloads Shared Operator &(ByVal collection1 As WaveformCollection, ByVal collection2 As WaveformCollection) As WaveformCollection
        'checks if errors have occured in the original collections and the waveform collection is not falsely modified
        Dim wfms1 As Integer = collection1.Count
        ' Counts are captured before any work so that the check further down can detect whether
        ' either source changed while it was being copied.
        Dim wfms2 As Integer = collection2.Count
        'creates new collection to hold final waveform collection
        Dim wfms As New WaveformCollection
        'tests to see if errors occur in the new waveform collection
        Dim err As WaveformErrors = WaveformErrors.NoError
        ' Every waveform goes through Add, so a name shared by both collections, or a second
        ' collection whose x-axis or point count differs from the first, throws ErrorCodeConcat.
        ' Concatenating two empty collections returns an empty one.
        For Each wfm As Waveform In collection1.Values
            err = wfms.Add(wfm)
            If Not err = WaveformErrors.NoError Then Throw WaveformExceptions.ErrorCodeConcat
        Next
        For Each wfm As Waveform In collection2.Values
            err = wfms.Add(wfm)
            If Not err = WaveformErrors.NoError Then Throw WaveformExceptions.ErrorCodeConcat
        Next
        If Not wfms1 = collection1.Count OrElse Not wfms2 = collection2.Count Then Throw WaveformExceptions.OriginalCollectionsModified
        If Not wfms.Count = wfms1 + wfms2 Then Throw WaveformExceptions.DataLostDuringConcat
        Return wfms
    End Operator

    ''' <summary>
    ''' Returns names of all the waveforms in the collection sorted as per insertion order.
    ''' </summary>
    Public ReadOnly Property WaveformNames As String()
        Get
            Dim names As New List(Of String)
            Dim name As String
            ' OrderedDictionary enumerates its keys in insertion order; the returned array is a
            ' fresh copy, so changing it does not affect the collection.
            For Each name In Me.Keys
                names.Add(name.ToString)
            Next
            Return names.ToArray()
        End Get
    End Property


    ''' <summary>
    ''' Returns the number of points in every waveform in the collection. Defaults to zero if the collection is empty.
    ''' </summary>
    Public ReadOnly Property NumberPoints As Integer
        Get
            ' Only item 0 is read; this stands for the whole collection because Add rejects
            ' mismatched point counts.
            If Count > 0 Then Return Me.Item(0).NumberPoints
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Returns the xdata object of every waveform in the collection. (Every waveform in a collection has the same xdata).
    ''' </summary>
    Public ReadOnly Property X As XData
        Get
            If Count > 0 Then Return Me.Item(0).X
            ' For an empty collection the x-axis has empty units and NaN start and delta, so any
            ' arithmetic on it yields NaN.
            Return New XData("", Double.NaN, Double.NaN)
        End Get
    End Property

    ''' <summary>
    ''' Returns an array of all the values (waveforms) in the waveform collection in the order they were added. Use <see cref="WaveformNames"/> to get the corresponding names.
    ''' </summary>
    Public ReadOnly Property Values As Waveform()
        Get
            Dim waveforms As New List(Of Waveform)
            For Each name As String In Me.Keys
                ' Each lookup goes through ITEM(String), which rebuilds the name array to test
                ' membership before returning the entry.
                waveforms.Add(Me.Item(name))
            Next
            Return waveforms.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Returns or sets the waveform using the waveform name. Throws an error if specified waveform is not found or if the collection is empty.
    ''' </summary>
    Default Public Overloads Property ITEM(ByVal name As String) As Waveform
        Get
            ' Membership is tested against the name list so that a missing name throws
            ' KeyNotFoundException instead of the base indexer returning Nothing.
            If WaveformNames.Contains(name) Then Return DirectCast(MyBase.Item(name), Waveform)
            Throw New KeyNotFoundException("The waveform " & name & " is not in this collection.")
        End Get
        Set(ByVal value As Waveform)
            ' The setter bypasses Add's checks: an unknown name is appended and a known name has
            ' its waveform replaced in place.
            MyBase.Item(name) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the waveform using the waveform index. Throws error if specified index is not valid.
    ''' </summary>
    Default Public Overloads Property ITEM(ByVal index As Integer) As Waveform
        Get
            ' Valid indices run from 0 to Count - 1; for an empty collection the message reads
            ' "Range: 0 to -1".
            If index >= Count OrElse index < 0 Then Throw New IndexOutOfRangeException("Index out of range (Range: 0 to " & Count - 1 & ").")
            Return DirectCast(MyBase.Item(index), Waveform)
        End Get
        Set(value As Waveform)
            ' The base OrderedDictionary setter throws ArgumentOutOfRangeException for an index
            ' outside the collection.
            MyBase.Item(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Exports contents of waveform collection to given csv file format.
    ''' </summary>
    ''' <param name="fileName">Name of export file. The ".csv" extension is to be provided by the user.</param>
    ''' <param name="wfmNames">Names of waveforms to be exported to the csv file. Specifying nothing (or null) exports all waveforms in the order they were added to the collection. </param>
    ''' <returns><see cref="WaveformErrors"/>.NoError (= 0) if waveform successfully exported, error code otherwise.</returns>
    ''' <remarks>The waveform can't be exported if:
    ''' <list type="bullet">
    ''' <item><see cref="WaveformErrors.WaveformCollectionEmpty"/> if the collection is empty.</item>
    ''' </list>
    ''' Note: Final file will be formated as (X,y1,y2,y3...). For complex and pair waveforms, both y-data waveforms (secondaryData) are included.
    ''' </remarks>
    Public Function ExportCSV(ByVal fileName As String, Optional ByVal wfmNames As String() = Nothing) As WaveformErrors
        ' Returns before the file is opened, so an empty collection creates or overwrites nothing.
        If Count = 0 Then Return WaveformErrors.WaveformCollectionEmpty
        Dim xtitle As String
        ' The x column title is chosen only from these exact spellings, so for example "ns" gives
        ' "Time" while "GHz" or "ms" fall through to "X Values".
        If {"S", "s", "ns", "nS", "Ns", "NS"}.Contains(X.Units) Then
            xtitle = "Time"
        ElseIf {"db", "dB", "Db", "DB"}.Contains(X.Units) Then
            xtitle = "Decibel"
        ElseIf {"hz", "Hz", "hZ", "HZ"}.Contains(X.Units) Then
            xtitle = "Frequency"
        Else
            xtitle = "X Values"
        End If
        ' With no list given, every waveform is written in insertion order; a supplied list
        ' chooses both the subset and the column order, and an unknown name throws
        ' KeyNotFoundException from ITEM.
        If IsNothing(wfmNames) Then
            wfmNames = Me.WaveformNames
        End If
        ' The False argument overwrites any existing file instead of appending to it.
        Dim writer As New IO.StreamWriter(fileName, False)
        ' The first header cell combines title and units, e.g. "Frequency (Hz)"; ImportCSV later
        ' recovers the units from the last space-separated token of this cell.
        writer.Write(xtitle & " (" & X.Units & ")")
        For Each name As String In wfmNames
            Dim Wfm As Waveform = Me.ITEM(name)
            writer.Write("," & Wfm.Y.name & " (" & Wfm.Y.primaryUnits & ")")
            If Not IsNothing(Wfm.Y.secondaryData) Then
                ' Waveforms with secondary data get a second column with the same name but the
                ' secondary units; ImportCSV rejoins two adjacent columns only when their units
                ' differ.
                writer.Write("," & Wfm.Y.name & " (" & Wfm.Y.secondaryUnits & ")")
            End If
        Next
        writer.WriteLine()
        For i As Integer = 0 To NumberPoints - 1
            ' Each x value is recomputed as Start + Delta * i; the format gives seven significant
            ' digits and shows the exponent sign only when negative, e.g. 2.5e-10 becomes
            ' "2.500000E-10".
            writer.Write((X.Start + X.Delta * i).ToString("0.000000E-00", Globalization.CultureInfo.InvariantCulture))
            For Each name As String In wfmNames
                Dim Wfm As Waveform = Me.Item(name)
                ' Indexing by i up to NumberPoints - 1 relies on every waveform having the same
                ' number of points as item 0.
                writer.Write("," & Wfm.Y.primaryData(i).ToString("0.000000E-00", Globalization.CultureInfo.InvariantCulture))
                If Not IsNothing(Wfm.Y.secondaryData) Then
                    writer.Write("," & Wfm.Y.secondaryData(i).ToString("0.000000E-00", Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            writer.WriteLine()
        Next
        writer.Close()
        writer = Nothing 'Release File Handle
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Matches ExportCSV except that only primary data and primary units are written, so secondary
    ''' data of complex waveforms is omitted. Because ImportCSV pairs adjacent columns whose units
    ''' differ, two neighbouring waveforms with different primary units will read back as one
    ''' waveform.
    ''' </summary>
    Public Function ExportCSV_Mag(ByVal fileName As String, Optional ByVal wfmNames As String() = Nothing) As WaveformErrors
        If Count = 0 Then Return WaveformErrors.WaveformCollectionEmpty
        Dim xtitle As String
        If {"S", "s", "ns", "nS", "Ns", "NS"}.Contains(X.Units) Then
            xtitle = "Time"
        ElseIf {"db", "dB", "Db", "DB"}.Contains(X.Units) Then
            xtitle = "Decibel"
        ElseIf {"hz", "Hz", "hZ", "HZ"}.Contains(X.Units) Then
            xtitle = "Frequency"
        Else
            xtitle = "X Values"
        End If
        If IsNothing(wfmNames) Then
            wfmNames = Me.WaveformNames
        End If
        Dim writer As New IO.StreamWriter(fileName, False)
        writer.Write(xtitle & " (" & X.Units & ")")
        For Each name As String In wfmNames
            Dim Wfm As Waveform = Me.ITEM(name)
            writer.Write("," & Wfm.Y.name & " (" & Wfm.Y.primaryUnits & ")")
        Next
        ' Ends the header row; each following row holds one x value and one primary value per
        ' selected waveform.
        writer.WriteLine()
        For i As Integer = 0 To NumberPoints - 1
            writer.Write((X.Start + X.Delta * i).ToString("0.000000E-00", Globalization.CultureInfo.InvariantCulture))
            For Each name As String In wfmNames
                Dim Wfm As Waveform = Me.Item(name)
                writer.Write("," & Wfm.Y.primaryData(i).ToString("0.000000E-00", Globalization.CultureInfo.InvariantCulture))
            Next
            writer.WriteLine()
        Next
        writer.Close()
        writer = Nothing 'Release File Handle
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Exports contents of waveform collection to the specified .s4p file.
    ''' </summary>
    ''' <param name="fileName">Name of export file. The ".s4p" extension is to be provided by the user.</param>
    ''' <param name="Z0">Reference impedance written to the option line of the file.</param>
    ''' <returns><see cref="WaveformErrors"/>.NoError (= 0) if waveform successfully exported, error code otherwise.</returns>
    ''' <remarks>The waveform can't be exported if:
    ''' <list type="bullet">
    ''' <item><see cref="WaveformErrors.WaveFormCollectionEmpty"/> if the collection is empty.</item>
    ''' </list></remarks>
    Public Function ExportS4P(ByVal fileName As String, ByVal Z0 As Double) As WaveformErrors
        'Checks to see if the waveform collection is empty
        If Count = 0 Then Return WaveformErrors.WaveformCollectionEmpty

        Dim writer As New System.IO.StreamWriter(fileName, False)
        ' Lines starting with "!" are comments in the Touchstone format; the four bracketed lines
        ' describe the row layout of the data that follows.
        writer.Write("!Example Labs, Waveform_2_S4P A.1" & vbCrLf)
        writer.Write("!Date: " & Format(Date.Now, "MM dd, yyyy HH:mm:ss") & vbCrLf)
        writer.Write("!S4P File: Measurements" & vbCrLf)
        writer.Write("!<S11,S12,S13,S14>" & vbCrLf)
        writer.Write("!<S21,S22,S23,S24>" & vbCrLf)
        writer.Write("!<S31,S32,S33,S34>" & vbCrLf)
        writer.Write("!<S41,S42,S43,S44>" & vbCrLf)
        ' Option line: frequency in Hz, S-parameters, real/imaginary pairs, and reference
        ' resistance Z0 written with its default string form (e.g. "# Hz S RI R 50").
        writer.Write("# Hz S RI R " & Z0 & vbCrLf)
        Dim Counter As Integer = 1
        Dim Counter2 As Integer = 1
        For i As Integer = 0 To NumberPoints - 1
            ' X values are multiplied by 1e9 before writing, so x data in GHz comes out in Hz:
            ' with Start 0.01 and Delta 0.01, point i = 2 is written as 3.000000E07.
            writer.Write((1000000000 * (X.Start + X.Delta * i)).ToString("0.000000E00"))
            ' Every waveform is written at every frequency in insertion order, each as primary
            ' (real) then secondary (imaginary). Secondary data must therefore be present, and 16
            ' waveforms ordered S11, S12, ..., S44 give one full 4x4 matrix per point.
            For Each Name As String In Me.WaveformNames
                Dim Wfm As Waveform = Me.ITEM(Name)
                writer.Write(vbTab & Wfm.Y.primaryData(i).ToString("0.00000000E-00"))
                writer.Write(vbTab & Wfm.Y.secondaryData(i).ToString("0.00000000E-00"))
                ' Counter2 counts the waveforms written on the current line; after every fourth
                ' one the line is broken. Each matrix row therefore takes one line of eight
                ' numbers, and continuation lines carry no frequency. Counter2 carries across
                ' frequency points, so only a multiple of four waveforms keeps each frequency
                ' starting a new line.
                If (Counter2 = 4) Then
                    writer.Write(vbCrLf)
                    If (Counter < 4) Then
                        For j As Integer = 1 To (((X.Start + X.Delta * i).ToString("0.000000E-00")).Length())
                        Next
                    Else
                        ' Counter tracks which of the four rows was just finished; after row 4 it
                        ' is set to 0 and then incremented back to 1 for the next frequency.
                        Counter = 0
                    End If
                    Counter2 = 0
                    Counter += 1
                End If
                Counter2 += 1
            Next
        Next
        writer.Close()
        writer = Nothing 'Release File Handle
        Return WaveformErrors.NoError
    End Function
    ''' <summary>
    ''' Exports contents of waveform collection to the specified .s2p file
    ''' </summary>
    ''' <param name="fileName">Name of export file. The ".s2p" extension is to be provided by the user.</param>
    ''' <param name="Z0">Reference impedance written to the option line of the file.</param>
    ''' <returns><see cref="WaveformErrors"/>.NoError (= 0) if waveform successfully exported, error code otherwise.</returns>
    ''' <remarks>The waveform can't be exported if:
    ''' <list type="bullet">
    ''' <item><see cref="WaveformErrors.WaveformCollectionEmpty"/> if the collection is empty</item>
    ''' </list></remarks>
    Public Function ExportS2P(ByVal fileName As String, ByVal Port As Integer, ByVal Z0 As Double) As WaveformErrors
        If Count = 0 Then Return WaveformErrors.WaveformCollectionEmpty
        Dim writer As New IO.StreamWriter(fileName, False)
        writer.Write("!Example Labs, Waveform_2_S2P A.1" & vbCrLf)
        writer.Write("!Date: " & Format(Date.Now, "MM dd, yyyy HH:mm:ss") & vbCrLf)
        writer.Write("!S2P File: Measurements" & vbCrLf)
        writer.Write("!<S11>" & vbCrLf)
        writer.Write("!<S21>" & vbCrLf)
        writer.Write("!<S12>" & vbCrLf)
        writer.Write("!<S22>" & vbCrLf)
        ' Port only selects which order this comment line lists; the data below is written in
        ' collection order either way.
        If (Port = 2) Then
            writer.Write("!S2P File: Measurements : S22, S21, S12, S11" & vbCrLf)
        Else
            writer.Write("!S2P File: Measurements : S11, S12, S21, S22" & vbCrLf)
        End If
        ' Uses the same option line as ExportS4P: Hz, S-parameters, real/imaginary, reference
        ' resistance Z0.
        writer.Write("# Hz S RI R " & Z0 & vbCrLf)

        ' Writes one line per frequency: the scaled x value, then a real and imaginary pair per
        ' waveform in insertion order. A standard 2-port file therefore needs four waveforms added
        ' as S11, S21, S12, S22, matching the header comment lines.
        For i As Integer = 0 To NumberPoints - 1
            writer.Write((1000000000 * (X.Start + X.Delta * i)).ToString("0.000000E00"))
            For Each Name As String In Me.WaveformNames
                Dim Wfm As Waveform = Me.ITEM(Name)
                writer.Write(" " & Wfm.Y.primaryData(i).ToString("0.00000000E-00"))
                writer.Write(" " & Wfm.Y.secondaryData(i).ToString("0.00000000E-00"))
            Next
            writer.Write(vbCrLf)
        Next

        writer.Close()
        writer = Nothing 'Release File Handle
        Return WaveformErrors.NoError

    End Function

    ''' <summary>
    ''' importedCollection is assigned only after parsing succeeds, so on InvalidFileData the
    ''' caller's variable keeps its previous value.
    ''' </summary>
    Public Shared Function ImportCSV(ByVal fileName As String, ByRef importedCollection As WaveformCollection) As WaveformErrors
        Dim collection As New WaveformCollection
        Dim allData As New Dictionary(Of String, Double())
        Dim units As String = ""
        Dim start As Double = 0
        Dim delta As Double = 0
        Try
            'Reads all lines from file into memory
            Dim allLines As String() = IO.File.ReadAllLines(fileName)

            'parse out the header information
            Dim allHeaders As String() = allLines(0).Split(","c)

            'Store the contents of all the data columns into this list
            Dim allDataList As New List(Of Double())

            'extract the data into a nested array and add to allData Dictionary
            For Each line As String In allLines.Skip(1)
                ' Each data row is split on commas and read with a decimal point, as the exports
                ' write it; a non-numeric or blank cell throws, which the Catch turns into
                ' InvalidFileData.
                allDataList.Add(Array.ConvertAll(line.Split(","c), Function(item) Double.Parse(item, Globalization.CultureInfo.InvariantCulture)))
            Next

            'Loop through the headers and fill up the allData Dictionary
            For columnIndex As Integer = 0 To allHeaders.Length - 1
                ' Rows are transposed into one array per header column. A row shorter than the
                ' header throws and is caught. A repeated header text overwrites the earlier
                ' column, leaving fewer entries than headers.
                Dim dataColumns(0 To allDataList.Count - 1) As Double
                For row As Integer = 0 To allDataList.Count - 1
                    dataColumns(row) = allDataList(row)(columnIndex)
                Next

                allData(allHeaders(columnIndex)) = dataColumns
            Next

            'get units at alldata.keys(0)
            units = allData.Keys.ElementAt(0).Split(" "c).Last.Trim("("c, ")"c)
            ' Only the first two x values are read: start is the first and delta is the difference
            ' of the first two, so any later spacing is ignored. A file with fewer than two data
            ' rows throws here and yields InvalidFileData.
            start = allData(allData.Keys.ElementAt(0))(0)
            delta = allData(allData.Keys.ElementAt(0))(1) - allData(allData.Keys.ElementAt(0))(0)
        Catch ex As Exception
            Return WaveformErrors.InvalidFileData
        End Try


        ' Column 0 holds x, so waveforms start at column 1; key is advanced inside the loop when a
        ' column is consumed as a secondary.
        For key As Integer = 1 To allData.Count - 1
            '========================================================================================
            'check to see whether a complex value exists
            'there will always be one primary, and the secondary y value will be optional
            'if secondary exists we add it in
            '========================================================================================
            If key = allData.Count - 1 Then 'check to see if this is the last pair
                Dim pyDataKey As String = allData.Keys.ElementAt(key)
                ' The waveform name is the header text before the first "(", trimmed, e.g. "S21
                ' (dB)" gives "S21".
                Dim name As String = pyDataKey.Split("("c)(0).Trim
                Dim py_unitsString As String
                Try 'if analysis has rectangular in the name ie 'Analysis1_R' there is no unit string
                    ' Units are taken from between the parentheses; a header with no "(" makes the
                    ' index fail and falls back to "AUTO".
                    py_unitsString = pyDataKey.Split("("c)(1).Trim("("c).Trim(")"c)
                Catch ex As Exception
                    py_unitsString = "AUTO"
                End Try

                Dim pyArrayData() As Double = allData(pyDataKey)

                'this will always be the last one so we don't need to check if a secondary actually exists
                If collection.Add(New Waveform(New XData(units, start, delta), New YData(name, py_unitsString, pyArrayData))) <> WaveformErrors.NoError Then Return WaveformErrors.InvalidFileData
            Else ' not the last pair

                'there are two pairs
                Dim pyDataKey As String = allData.Keys.ElementAt(key)
                Dim qyDataKey As String = allData.Keys.ElementAt(key + 1)
                Dim name As String = pyDataKey.Trim.Split("("c)(0).Trim
                Dim py_unitsString As String
                Dim qy_unitsString As String

                Try
                    py_unitsString = pyDataKey.Split("("c)(1).Trim("("c).Trim(")"c)
                Catch ex As Exception
                    py_unitsString = "AUTO"
                End Try
                Try
                    qy_unitsString = qyDataKey.Split("("c)(1).Trim("("c).Trim(")"c)
                Catch ex As Exception
                    qy_unitsString = "AUTO"
                End Try

                Dim pyArrayData() As Double = allData(pyDataKey)
                Dim qyArrayData() As Double = Nothing

                ' Adjacent columns pair into one waveform only when their units differ, using the
                ' first column's name. "S21 (Re)" and "S21 (Im)" become one waveform, and so would
                ' "A (V)" and "B (A)" under the name A. "A (V)" and "B (V)", or two columns
                ' without units (both "AUTO"), stay separate.
                If Not (py_unitsString = qy_unitsString) Then ' not a match, means there's a secondary
                    qyArrayData = allData(qyDataKey)
                    'added to increment key again
                    key += 1
                End If

                If IsNothing(qyArrayData) Then
                    If collection.Add(New Waveform(New XData(units, start, delta), New YData(name, py_unitsString, pyArrayData))) <> WaveformErrors.NoError Then Return WaveformErrors.InvalidFileData
                Else
                    ' The combined waveform carries both units strings, so ExportCSV writes it
                    ' back as two same-named columns that this pairing rule rejoins.
                    If collection.Add(New Waveform(New XData(units, start, delta), New YData(name, py_unitsString, pyArrayData, qy_unitsString, qyArrayData))) <> WaveformErrors.NoError Then Return WaveformErrors.InvalidFileData
                End If
            End If
        Next

        importedCollection = collection
        Return WaveformErrors.NoError
    End Function

End Class
