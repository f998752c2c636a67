''' <summary>
''' Parses a Touchstone S-parameter file into one waveform per S-parameter, holding real and
''' imaginary parts over frequency in GHz. The port count comes from the file extension. The option
''' line sets the frequency unit, number format and reference impedance. Data lines are joined until
''' they hold one full frequency point. Any exception becomes InvalidFileData, and the collection
''' passed in must already exist.
''' </summary>
Public Module ImportSnP
    Public Function ImportSnPFile(filename As String,
                             ByRef SnPWFC As WaveformCollection,
                             ByRef Frequency() As Double,
                             ByRef NumberOfPorts As Integer,
                             ByRef Z0 As Double) As WaveformErrors
        Try
            ' For "board.s4p" the extension becomes "S4P", and the digits between S and P give 4
            ' ports. Other extensions keep the caller's value, and zero is rejected.
            Dim ext As String = filename.Substring(filename.LastIndexOf(".") + 1, filename.Length - 1 - filename.LastIndexOf(".")).ToUpper
            If ext.Substring(0, 1) = "S" And ext.Substring(ext.Length - 1, 1) = "P" Then
                NumberOfPorts = CDbl(ext.Substring(1, ext.Length - 2))
            End If
            If NumberOfPorts = 0 Then Return WaveformErrors.InvalidFileData

            Dim Fstart, Fstep As Double
            Fstart = 0.0
            Fstep = 0.0
            Dim i, j, i_f As Integer
            Dim z0_value As Integer = 0

            Dim lines() As String = IO.File.ReadAllLines(filename)
            Dim ii As Long = 0
            Dim freq_mult As Integer = 1 'GHz
            Dim data_type As Integer = 1 'RI
            While lines(ii).StartsWith("#") Or lines(ii).StartsWith("!")
                If lines(ii).StartsWith("#") Then
                    'Read the option line for freq mult and data type
                    If InStr(lines(ii).ToUpper, "KHZ") Then
                        freq_mult = 1000000
                    ElseIf InStr(lines(ii).ToUpper, "MHZ") Then
                        freq_mult = 1000
                    ElseIf InStr(lines(ii).ToUpper, "GHZ") Then
                        freq_mult = 1
                    ElseIf InStr(lines(ii).ToUpper, "HZ") Then 'Hz; no unit stays GHz
                        freq_mult = 1000000000
                    End If
                    If InStr(lines(ii).ToUpper, "RI") Then
                        data_type = 1
                    ElseIf InStr(lines(ii).ToUpper, "DB") Or InStr(lines(ii).ToUpper, "MAG") Then
                        data_type = 2
                    ElseIf InStr(lines(ii).ToUpper, "MA") Or InStr(lines(ii).ToUpper, "LIN") Then
                        data_type = 3
                    Else 'no format keyword: MA
                        data_type = 3
                    End If
                    lines(ii) = lines(ii).Replace(vbTab.ToString, " ")
                    lines(ii) = Trim(lines(ii))
                    Dim option_items() As String = lines(ii).Split()
                    'no "R <value>" part: 50 ohms
                    z0_value = If(IsNumeric(option_items(lines(ii).Split().Length - 1)), CInt(option_items(lines(ii).Split().Length - 1)), 50)
                End If
                ii = ii + 1
            End While

            Z0 = z0_value

            'The 'most' minimum f is (ii+3*NumberOfPorts+1)
            i_f = ii
            Dim temp_val As Integer
            'parse text and compile RI list
            Dim RILine As New List(Of Double())
            ii = 0
            Dim temp_line As String = ""
            ' Lines are appended until there are N*N*2+1 tokens: the frequency plus one pair per
            ' parameter. A 2-port point needs 9 tokens, while a 4-port point needs 33 spread over
            ' several lines.
            For Each line As String In lines.Skip(i_f)
                If line.StartsWith("!") Or line.StartsWith("#") Then
                    Continue For
                End If
                line = line.Replace(vbTab.ToString, " ")
                line = Trim(line)
                If line.Length > 0 Then
                    While InStr(line, "  ", 0)
                        line = Trim(line).Replace("  ", " ")
                    End While
                    While InStr(line, Environment.NewLine, 0)
                        line = Trim(line).Replace("  ", " ")
                    End While
                End If
                temp_line = temp_line + line + " "
                temp_val = temp_line.Trim.Split(" ").Length
                If temp_val >= (NumberOfPorts * NumberOfPorts * 2 + 1) Then
                    RILine.Add(Array.ConvertAll(temp_line.Trim.Split(" "), Function(item) CDbl(item)))
                    ii = 0
                    temp_line = ""
                End If
            Next

            Dim data_length As Long = RILine.LongCount
            ReDim Frequency(data_length - 1)
            For i = 0 To data_length - 1
                Frequency(i) = RILine(i)(0) / freq_mult
            Next
            'FStart and FStep from Frequenct array so that it matches with Frequency array
            Fstart = Frequency(0)
            ' This needs at least two points, and fewer raises an exception that becomes
            ' InvalidFileData. Only the first two frequencies set the even spacing.
            Fstep = Frequency(1) - Frequency(0)
            'collect S-data and compose waveforms
            Dim Re(), Im() As Double
            Dim WF_0 As Waveform
            Dim wf_name As String = ""
            For i = 1 To NumberOfPorts
                For j = 1 To NumberOfPorts
                    ReDim Re(data_length - 1)
                    ReDim Im(data_length - 1)
                    ' Touchstone 2-port lines hold S11 S21 S12 S22; other port counts go row by row.
                    Dim k As Integer = If(NumberOfPorts = 2, (j - 1) * NumberOfPorts + i, (i - 1) * NumberOfPorts + j)
                    For i_f = 0 To data_length - 1
                        Dim Re_temp As Double = RILine(i_f)(k * 2 - 1)
                        Dim Im_temp As Double = RILine(i_f)(k * 2)
                        If data_type = 1 Then
                            Re(i_f) = Re_temp
                            Im(i_f) = Im_temp
                        ElseIf data_type = 2 Then
                            ' Magnitude is 10^(dB/20) and the angle is in degrees, so -6 dB at 90°
                            ' gives about 0 + 0.501i.
                            Re(i_f) = 10 ^ (Re_temp / 20.0) * Math.Cos(Im_temp / 180.0 * Math.PI)
                            Im(i_f) = 10 ^ (Re_temp / 20.0) * Math.Sin(Im_temp / 180.0 * Math.PI)
                        ElseIf data_type = 3 Then
                            Re(i_f) = Re_temp * Math.Cos(Im_temp / 180.0 * Math.PI)
                            Im(i_f) = Re_temp * Math.Sin(Im_temp / 180.0 * Math.PI)
                        End If
                    Next
                    ' Waveforms are added in row order, S1_1, S1_2 and so on.
                    wf_name = "S" & i & "_" & j
                    WF_0 = New Waveform(New XData("GHz", Fstart, Fstep), New YData(wf_name, "Real", Re, "Img", Im))
                    SnPWFC.Add(WF_0)
                Next
            Next
        Catch ex As Exception
            Return WaveformErrors.InvalidFileData
        End Try

        Return WaveformErrors.NoError
    End Function
End Module
