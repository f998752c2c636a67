''' <summary>
''' Reads a two-column, tab- or comma-separated text file into a Waveform with evenly spaced X
''' values. The first nonblank line is a header naming each column with its unit in parentheses.
''' Each later line is one point: its first field is X and its second is Y.
''' </summary>
Public Module ImportCSV_data
    Public Function ImportCSV(filename As String,
                              ByRef wf As Waveform,
                              ByRef Xunit As String, ByRef Yunit As String, ByRef wf_name As String,
                              ByRef Xmin As Double, ByRef Xstep As Double, ByRef numberofpoints As Long)
        Dim Delimiter As Char = vbTab
        Dim ii As Long = 0
        Dim Read_line As String

        ' Blank lines, such as one at the end of the file, hold no point.
        Dim lines() As String = IO.File.ReadAllLines(filename).Where(Function(line) line.Trim() <> "").ToArray()
        ' The header is not a point, so four nonblank lines give three points, and Yvalues is
        ' sized from this count.
        numberofpoints = (lines.Length - 1)

        Read_line = lines(0)

        ' Removes spaces and turns tabs into commas, so the header "Time (ns)<tab>Volt (mV)"
        ' becomes "Time(ns),Volt(mV)".
        For ii = 0 To Read_line.Length
            Read_line = Read_line.Replace(" ", "")
            Read_line = Read_line.Replace(Delimiter.ToString, ",")
        Next
        Xunit = Read_line
        Xunit = Xunit.Substring(0, Xunit.IndexOf(","))

        ' The X unit is the text inside the first parentheses, "ns" in the example. If there are
        ' no parentheses, or nothing between them, the unit is "S".
        If Xunit.Length > 1 And Xunit.IndexOf("(") >= 0 And (Xunit.IndexOf(")") - Xunit.IndexOf("(")) > 1 Then
            Xunit = Xunit.Substring(Xunit.IndexOf("(") + 1, Xunit.IndexOf(")") - Xunit.IndexOf("(") - 1)
        Else
            Xunit = "S"
        End If

        ' Y column
        Yunit = Read_line
        ' Keeps the text after the first comma and cuts it at any next comma, leaving "Volt(mV)".
        ' This yields the name "Volt" and the unit "mV", with "Rho" used when no unit is given.
        If Yunit.Length > Yunit.IndexOf(",") + 1 Then
            Yunit = Yunit.Substring(Yunit.IndexOf(",") + 1, Yunit.Length - Yunit.IndexOf(",") - 1)
        End If
        If Yunit.IndexOf(",") >= 0 Then
            Yunit = Yunit.Substring(0, Yunit.IndexOf(","))
        End If
        'capture waveform name 
        If Yunit.IndexOf("(") >= 0 Then
            wf_name = Yunit.Substring(0, Yunit.IndexOf("("))
        Else
            wf_name = Yunit.Substring(0, Yunit.Length)
            If Yunit.IndexOf(")") >= 0 Then
                wf_name = Yunit.Substring(0, Yunit.IndexOf(")"))
            End If
        End If

        'capture unit
        If Yunit.Length > 1 And Yunit.IndexOf("(") >= 0 And (Yunit.IndexOf(")") - Yunit.IndexOf("(")) > 1 Then
            Yunit = Yunit.Substring(Yunit.IndexOf("(") + 1, Yunit.IndexOf(")") - Yunit.IndexOf("(") - 1)
        Else
            Yunit = "Rho"
        End If

        'loading data
        Dim input As New List(Of Double())
        Dim Yvalues As Double() = New Double(numberofpoints - 1) {}
        ii = 0
        For Each line As String In lines.Skip(1)
            ' Tabs and commas become spaces and runs of spaces collapse, so the line splits into
            ' numeric fields. CDbl throws on a non-numeric field, and nothing here catches it.
            line = line.Replace(Delimiter.ToString, " ")
            line = line.Replace(",", " ")

            line = Trim(line)
            While InStr(line, "  ", 0)
                line = Trim(line).Replace("  ", " ")
            End While
            input.Add(Array.ConvertAll(line.Split(" "), Function(item) CDbl(item)))
            If ii = 0 Then
                Xmin = input(ii)(0)
                Yvalues(ii) = input(ii)(1)
            ElseIf ii = 1 Then
                ' X values 0.5 and 0.75 give Xstep 0.25. X values after the second row are
                ' ignored.
                Xstep = input(ii)(0) - Xmin
                Yvalues(ii) = input(ii)(1)
            Else
                Yvalues(ii) = input(ii)(1)
            End If
            ii = ii + 1
        Next

        wf = New Waveform(New XData(Xunit, Xmin, Xstep), New YData(wf_name, Yunit, Yvalues))

        Return WaveformErrors.NoError
    End Function
End Module
