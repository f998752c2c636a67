Imports ILNumerics
Imports ILNumerics.ILMath

''' <summary>
''' Derives waveforms from complex network-parameter data, with real parts in primaryData and
''' imaginary parts in secondaryData. The lookup functions search a WaveformCollection by name,
''' report the outcome as a WaveformErrors code and return the result through a ByRef Waveform that
''' is assigned only on NoError. The re-referencing functions expect N squared waveforms ordered row
''' by row, so entry column + row*N is S(row, column), all on one X axis. They rebuild each
''' frequency point as a matrix, transform it and write the results into a new collection.
''' </summary>
Module wfCalculation
    ''' <summary>
    ''' Any exception while scanning names becomes PortDoesNotExist, while a scan that finishes
    ''' without a match gives InvalidName; the first waveform whose name equals dataname is used.
    ''' </summary>
    Public Function calcSxxdB(ByVal sParameters As WaveformCollection, ByVal dataname As String, ByVal waveformName As String, ByRef returnWaveform As Waveform) As WaveformErrors
        Dim sParameterRealData As ILArray(Of Double) = New Double(0) {}
        Dim sParameterImagData As ILArray(Of Double) = New Double(0) {}
        Dim found As Boolean = False
        Try
            For i As Integer = 0 To sParameters.WaveformNames.Length - 1
                If sParameters.WaveformNames(i) = dataname Then
                    sParameterRealData = sParameters(i).Y.primaryData
                    sParameterImagData = sParameters(i).Y.secondaryData
                    found = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return WaveformErrors.PortDoesNotExist
        End Try

        If Not found Then
            Return WaveformErrors.InvalidName
        End If
        Dim dBData As ILArray(Of Double) = New Double(0) {}
        ' Writing index Length-1 first gives dBData one slot per input sample before the loop
        ' fills them.
        dBData.SetValue(0, sParameterRealData.Length - 1, 0)

        Dim AngleData As ILArray(Of Double)
        For i As Integer = 0 To sParameterRealData.Length - 1
            ' The dB value is 20*log10(sqrt(re^2+im^2)); for example, 0.6 + 0.8i has magnitude 1
            ' and gives 0 dB, while 0.1 + 0i gives -20 dB, and a zero sample yields negative
            ' infinity.
            dBData.SetValue(20 * log10(sqrt((sParameterRealData.GetValue(i, 0) ^ 2) + (sParameterImagData.GetValue(i, 0) ^ 2))), i, 0)
        Next
        ' atan2 takes the imaginary part first and works on whole arrays, so each angle lands in
        ' the right quadrant between -180 and 180 degrees; 0.6 + 0.8i gives about 53.13 degrees.
        AngleData = atan2(sParameterImagData, sParameterRealData) * (180 / pi)
        ' The new X axis repeats the collection's units, start and step, so the result lines up
        ' with the same frequencies.
        returnWaveform = New Waveform(New XData(sParameters.X.Units, sParameters.X.Start, sParameters.X.Delta),
                                      New YData(waveformName, "dB", dBData.ToArray, "Angle", AngleData.ToArray))
        Return WaveformErrors.NoError
    End Function


    ''' <summary>
    ''' Uses the same lookup and error codes as calcSxxdB, but passes the real and imaginary arrays
    ''' through unchanged under the units Real and Imag.
    ''' </summary>
    Public Function calcSxxRI(ByVal sParameters As WaveformCollection, ByVal dataname As String, ByVal waveformName As String, ByRef returnWaveform As Waveform) As WaveformErrors
        Dim sParameterRealData As ILArray(Of Double) = New Double(0) {}
        Dim sParameterImagData As ILArray(Of Double) = New Double(0) {}
        Dim found As Boolean = False

        Try
            For i As Integer = 0 To sParameters.WaveformNames.Length - 1
                If sParameters.WaveformNames(i) = dataname Then
                    sParameterRealData = sParameters(i).Y.primaryData
                    sParameterImagData = sParameters(i).Y.secondaryData

                    found = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return WaveformErrors.PortDoesNotExist
        End Try

        If Not found Then
            Return WaveformErrors.InvalidName
        End If

        returnWaveform = New Waveform(New XData(sParameters.X.Units, sParameters.X.Start, sParameters.X.Delta),
                                      New YData(waveformName, "Real", sParameterRealData.ToArray, "Imag", sParameterImagData.ToArray))
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Re-references a four-port collection from Z0 to Zref. If the rounded square root of the
    ''' count is not 4, the input collection itself is returned. Otherwise a new collection is built
    ''' with the same names, X axis and data, and it is returned as built when Zref equals Z0.
    ''' </summary>
    Public Function S4PTansformZ0ToZref(ByVal SnPWFC As WaveformCollection, ByVal Z0 As Double, ByVal Zref As Double) As WaveformCollection
        Dim S4PWFC As New WaveformCollection
        Dim sParameterRealData As ILArray(Of Double) = New Double(0) {}
        Dim sParameterImagData As ILArray(Of Double) = New Double(0) {}
        ' The port count is the rounded square root of the waveform count, so 16 waveforms give 4
        ' ports.
        Dim NumPorts As Integer = CInt(Math.Sqrt(SnPWFC.Count))

        If NumPorts <> 4 Then Return SnPWFC

        For i As Integer = 0 To SnPWFC.WaveformNames.Length - 1
            sParameterRealData = SnPWFC(i).Y.primaryData
            sParameterImagData = SnPWFC(i).Y.secondaryData
            Dim sParameterName As String = SnPWFC.WaveformNames(i)
            Dim S4PWF As New Waveform(New XData(SnPWFC.X.Units, SnPWFC.X.Start, SnPWFC.X.Delta),
                                      New YData(sParameterName, "Real", sParameterRealData.ToArray,
                                                "Imag", sParameterImagData.ToArray))
            S4PWFC.Add(S4PWF)
        Next

        ' This is the real reflection factor of the new reference against the old one: Z0 = 50 and
        ' Zref = 75 give 25/125 = 0.2.
        Dim Gamma As Double = (Zref - Z0) / (Zref + Z0)
        Dim S As ILNumerics.ILArray(Of ILNumerics.complex) = New ILNumerics.complex(4, 4)
        If Zref <> Z0 Then
            For fInd As Long = 0 To SnPWFC.NumberPoints - 1
                Dim row As New Integer
                Dim column As New Integer
                'PLACE TOUCHSTONE VALUES INTO MATRIX
                For column = 0 To 3
                    ' Waveforms 0-3 fill row 0, 4-7 row 1, 8-11 row 2 and 12-15 row 3, so the
                    ' collection must be ordered row-major.
                    S.SetValue(New complex(SnPWFC(column).Y.primaryData(fInd), SnPWFC(column).Y.secondaryData(fInd)), 0, column)
                    S.SetValue(New complex(SnPWFC(column + 4).Y.primaryData(fInd), SnPWFC(column + 4).Y.secondaryData(fInd)), 1, column)
                    S.SetValue(New complex(SnPWFC(column + 8).Y.primaryData(fInd), SnPWFC(column + 8).Y.secondaryData(fInd)), 2, column)
                    S.SetValue(New complex(SnPWFC(column + 12).Y.primaryData(fInd), SnPWFC(column + 12).Y.secondaryData(fInd)), 3, column)
                Next
                'CREATE IDENTITY MATRIX
                Dim I As ILNumerics.ILArray(Of ILNumerics.complex) = ILNumerics.ILMath.tocomplex(ILNumerics.ILMath.eye(4, 4))
                'CREATE NEW GAMMA VARIABLE AS A COMPLEX NUMBER: GammaC
                Dim GammaC As New ILNumerics.complex(Gamma, 0)
                Dim GammaS As ILNumerics.ILArray(Of ILNumerics.complex) = (GammaC * S)
                'INVERT
                Dim Simp As ILNumerics.ILInArray(Of ILNumerics.complex) = (I - GammaS)
                Dim Sinv As ILNumerics.ILArray(Of ILNumerics.complex) = ILNumerics.ILMath.pinv(Simp)
                ' Each frequency point becomes Snew = pinv(I - Gamma*S) * (S - Gamma*I); with
                ' Gamma 0 this reduces to S itself, and the pseudo-inverse still returns a matrix
                ' when I - Gamma*S is singular.
                Dim Snew As ILNumerics.ILArray(Of ILNumerics.complex) = ILNumerics.ILMath.multiply(Sinv, (S - (GammaC * I)))
                'Place New Values in S4PWFC
                For column = 0 To 3
                    ' Results go back through the same row-major mapping used for reading, so each
                    ' output waveform keeps its position and name.
                    S4PWFC(column).Y.primaryData(fInd) = Snew.GetValue(0, column).real
                    S4PWFC(column).Y.secondaryData(fInd) = Snew.GetValue(0, column).imag
                    S4PWFC(column + 4).Y.primaryData(fInd) = Snew.GetValue(1, column).real
                    S4PWFC(column + 4).Y.secondaryData(fInd) = Snew.GetValue(1, column).imag
                    S4PWFC(column + 8).Y.primaryData(fInd) = Snew.GetValue(2, column).real
                    S4PWFC(column + 8).Y.secondaryData(fInd) = Snew.GetValue(2, column).imag
                    S4PWFC(column + 12).Y.primaryData(fInd) = Snew.GetValue(3, column).real
                    S4PWFC(column + 12).Y.secondaryData(fInd) = Snew.GetValue(3, column).imag
                Next
            Next
        End If
        Return S4PWFC
    End Function
    ''' <summary>
    ''' This is the N-port form of S4PTansformZ0ToZref. It returns the input itself when the rounded
    ''' root of the count is 0 or Zref equals Z0, and otherwise applies the same formula with an
    ''' N-by-N identity.
    ''' </summary>
    Public Function SnPTansformZ0ToZref(ByVal SnPWFC As WaveformCollection, ByVal Z0 As Double, ByVal Zref As Double) As WaveformCollection
        Dim S4PWFC As New WaveformCollection
        Dim sParameterRealData As ILArray(Of Double) = New Double(0) {}
        Dim sParameterImagData As ILArray(Of Double) = New Double(0) {}
        ' Only the real/imaginary waveforms count, not the dB copies that Load_SnP_Click appends:
        ' for example, 9 of them give 3 ports.
        Dim NumPorts As Integer = CInt(Math.Sqrt(SnPWFC.Values.Count(Function(wfm) wfm.Y.primaryUnits = "Real")))

        If NumPorts = 0 Or Zref = Z0 Then Return SnPWFC

        For i As Integer = 0 To SnPWFC.WaveformNames.Length - 1
            sParameterRealData = SnPWFC(i).Y.primaryData
            sParameterImagData = SnPWFC(i).Y.secondaryData
            Dim sParameterName As String = SnPWFC.WaveformNames(i)
            Dim S4PWF As New Waveform(New XData(SnPWFC.X.Units, SnPWFC.X.Start, SnPWFC.X.Delta),
                                      New YData(sParameterName, "Real", sParameterRealData.ToArray,
                                                "Imag", sParameterImagData.ToArray))
            S4PWFC.Add(S4PWF)
        Next

        Dim Gamma As Double = (Zref - Z0) / (Zref + Z0)
        Dim S As ILNumerics.ILArray(Of ILNumerics.complex) = New ILNumerics.complex(4, 4)
        If Zref <> Z0 Then
            For fInd As Long = 0 To SnPWFC.NumberPoints - 1
                Dim row As New Integer
                Dim column As New Integer
                'PLACE TOUCHSTONE VALUES INTO MATRIX
                For column = 0 To NumPorts - 1
                    For row = 0 To NumPorts - 1
                        ' Entry column + row*NumPorts holds S(row, column); with 3 ports, row 1
                        ' column 2 reads waveform 5.
                        S.SetValue(New complex(SnPWFC(column + row * NumPorts).Y.primaryData(fInd),
                               SnPWFC(column + row * NumPorts).Y.secondaryData(fInd)), row, column)

                    Next
                Next
                'CREATE IDENTITY MATRIX
                Dim I As ILNumerics.ILArray(Of ILNumerics.complex) = ILNumerics.ILMath.tocomplex(ILNumerics.ILMath.eye(NumPorts, NumPorts))
                'CREATE NEW GAMMA VARIABLE AS A COMPLEX NUMBER: GammaC
                Dim GammaC As New ILNumerics.complex(Gamma, 0)
                ' Gamma is wrapped as a complex scalar so it can scale the complex matrices S and
                ' I.
                Dim GammaS As ILNumerics.ILArray(Of ILNumerics.complex) = (GammaC * S)
                'INVERT
                Dim Simp As ILNumerics.ILInArray(Of ILNumerics.complex) = (I - GammaS)
                Dim Sinv As ILNumerics.ILArray(Of ILNumerics.complex) = ILNumerics.ILMath.pinv(Simp)
                Dim Snew As ILNumerics.ILArray(Of ILNumerics.complex) = ILNumerics.ILMath.multiply(Sinv, (S - (GammaC * I)))
                'Place New Values in S4PWFC
                For column = 0 To NumPorts - 1
                    For row = 0 To NumPorts - 1
                        ' Every waveform's sample at fInd is overwritten in the new collection,
                        ' one frequency at a time, so NumberPoints sets the outer loop length.
                        S4PWFC(column + row * NumPorts).Y.primaryData(fInd) = Snew.GetValue(row, column).real
                        S4PWFC(column + row * NumPorts).Y.secondaryData(fInd) = Snew.GetValue(row, column).imag
                    Next
                Next
            Next
        End If
        Return S4PWFC
    End Function

    ''' <summary>
    ''' Converts one real/imaginary waveform to dB and angle with the same math as calcSxxdB. If
    ''' reading its Y arrays throws, it returns NotComplex and leaves dBWaveform unassigned.
    ''' </summary>
    Public Function calc_RI_dB(ByVal RIwaveform As Waveform, ByVal waveformName As String, ByRef dBWaveform As Waveform) As WaveformErrors
        Dim sParameterRealData As ILArray(Of Double) = New Double(0) {}
        Dim sParameterImagData As ILArray(Of Double) = New Double(0) {}
        Try
            sParameterRealData = RIwaveform.Y.primaryData
            sParameterImagData = RIwaveform.Y.secondaryData

        Catch ex As Exception
            Return WaveformErrors.NotComplex
        End Try
        Dim dBData As ILArray(Of Double) = New Double(0) {}
        dBData.SetValue(0, sParameterRealData.Length - 1, 0)

        Dim AngleData As ILArray(Of Double)
        For i As Integer = 0 To sParameterRealData.Length - 1
            dBData.SetValue(20 * log10(sqrt((sParameterRealData.GetValue(i, 0) ^ 2) + (sParameterImagData.GetValue(i, 0) ^ 2))), i, 0)
        Next
        AngleData = atan2(sParameterImagData, sParameterRealData) * (180 / pi)
        ' The output keeps the input's X axis and takes waveformName as its name.
        dBWaveform = New Waveform(New XData(RIwaveform.X.Units, RIwaveform.X.Start, RIwaveform.X.Delta),
                                      New YData(waveformName, "dB", dBData.ToArray, "Angle", AngleData.ToArray))
        Return WaveformErrors.NoError
    End Function
    ''' <summary>
    ''' Blocks the calling thread by polling Environment.TickCount until ms milliseconds have
    ''' passed, keeping the CPU busy instead of sleeping and processing no window messages
    ''' meanwhile.
    ''' </summary>
    Public Sub delayms(ByVal ms As Integer)
        Dim startingTicks As Integer
        startingTicks = Environment.TickCount
        ' The elapsed ticks are taken modulo 2^32, so the count wrapping past its maximum neither
        ' overflows nor ends the wait early.
        While ((CLng(Environment.TickCount) - startingTicks) And &HFFFFFFFFL) < ms
        End While
    End Sub
End Module
