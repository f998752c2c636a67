Imports System.Math
Imports Microsoft.VisualBasic.Conversion
Imports SnP_Tool.Waveform
Imports ILNumerics
''' <summary>
''' Signal-integrity routines that each take waveforms or arrays, return a WaveformErrors code and
''' hand results back through ByRef parameters, keeping no state between calls.
''' SDomainToTimeReflected chains GenerateStep, NicolsonGans (which pads through PaddingPoints) and
''' StepAndTransferFunctionIFFT (which filters bins through ExtractGansTerms) to turn complex
''' frequency data into rho or ohms over time. CalcSParameter runs the reverse path: NormalizeStep
''' on both steps, then Step2SParam, which pads with TDTWaveformPad, takes FFTs and divides spectra
''' with ComplexDivision. CalcTDTSkew relies on TDTPercentTime, which relies on TDTVoltTime, and the
''' Waveform overload of Convolve wraps the array overload.
''' </summary>
Public Module WaveformSI

    ''' <summary>
    ''' Builds a synthetic logistic step on the time grid stepStart..stepStop and turns it into a
    ''' bin-interleaved spectrum. It multiplies that spectrum by the complex points of sddWaveform,
    ''' inverse transforms the product and maps the real result to rho or ohms before cutting it to
    ''' outputStart..outputStop. sddWaveform.Y.secondaryData must hold the imaginary parts. Every
    ''' helper's error code is returned at once, leaving timeDomainWaveform as the caller passed it.
    ''' </summary>
    Public Function SDomainToTimeReflected(sddWaveform As Waveform, timeResolution As Double, riseTime As Double, stepStart As Double, stepStop As Double, outputStart As Double, outputStop As Double, units As TimeReturnType, waveformName As String, upperPercentage As Double, lowerPercentage As Double, ByRef timeDomainWaveform As Waveform, Optional systemDifferentialImpedance As Double = 100, Optional dcOffset As Double = 0) As WaveformErrors
        Dim amplitude As Double = 1
        Dim bcoeff As Double = 1
        ' RnaughtDelta is both the step amplitude handed to GenerateStep and the divisor that
        ' scales the inverse-transformed response into a reflection coefficient below, so both
        ' uses share this one value.
        Dim RnaughtDelta As Double = 0.4
        Dim error_ As WaveformErrors
        Dim inputStepWaveform As ILArray(Of Double) = New Double(0) {}
        ' Arguments are positional: RnaughtDelta fills stepAmplitude, amplitude fills bCoefficient
        ' and bcoeff fills cCoefficient, so the step is 0.4 / (1 + exp(-beta * t)) + dcOffset,
        ' which is 0.2 + dcOffset at t = 0 and settles at 0.4 + dcOffset.
        error_ = GenerateStep(timeResolution, stepStart, stepStop, RnaughtDelta, amplitude, bcoeff, dcOffset, riseTime, inputStepWaveform, upperPercentage, lowerPercentage)
        ' A nonzero WaveformErrors value converts to True here, so any failure code is passed
        ' straight back to the caller.
        If error_ Then
            Return error_
        End If
        Dim transferFunctionComplexArray As ILArray(Of complex) = New complex() {New complex(0, 0)}
        ' sddWaveform.X.Delta is passed as the frequency step, which NicolsonGans multiplies by
        ' 1e9, so it is read in GHz.
        error_ = NicolsonGans(timeResolution, inputStepWaveform, sddWaveform.X.Delta, transferFunctionComplexArray)
        If error_ Then
            Return error_
        End If

        Dim inputSignalSDD As ILArray(Of complex) = New complex() {New complex(0, 0)}
        ' Writing the last element first grows the ILNumerics array to NumberPoints rows, so the
        ' loop below fills an array already at full length.
        inputSignalSDD.SetValue(New complex(0, 0), {sddWaveform.NumberPoints - 1, 0})
        For i As Integer = 0 To inputSignalSDD.Length - 1
            ' Each bin takes primaryData as its real part and secondaryData as its imaginary part,
            ' so secondaryData needs at least NumberPoints entries.
            inputSignalSDD.SetValue(New complex(sddWaveform.Y.primaryData(i), sddWaveform.Y.secondaryData(i)), i, 0)
        Next

        Dim deviceResponseInTime As ILArray(Of Double) = New Double(0) {}
        ' The step spectrum goes in as the first argument and fixes the output length; the SDD
        ' array goes in second and is read one bin behind inside StepAndTransferFunctionIFFT.
        error_ = StepAndTransferFunctionIFFT(transferFunctionComplexArray, inputSignalSDD, deviceResponseInTime)
        If error_ Then
            Return error_
        End If

        Dim notation = "Ohms"
        ' Rho mode only rescales by 1 / 0.4; the default mode converts rho to impedance with Z =
        ' Zdiff * (1 + rho) / (1 - rho). A response of 0.04 gives rho 0.1 and, with the default
        ' 100 ohms, 100 * 1.1 / 0.9 = 122.2 ohms; a response equal to 0.4 makes rho 1 and divides
        ' by zero.
        Select Case units
            Case TimeReturnType.Rho
                notation = "Rho"
                For i As Integer = 0 To deviceResponseInTime.Length - 1
                    deviceResponseInTime.SetValue(deviceResponseInTime.GetValue(i, 0) / RnaughtDelta, i, 0)
                Next
            Case Else
                For i As Integer = 0 To deviceResponseInTime.Length - 1
                    deviceResponseInTime.SetValue(systemDifferentialImpedance * ((1 + deviceResponseInTime.GetValue(i, 0) / RnaughtDelta) / (1 - deviceResponseInTime.GetValue(i, 0) / RnaughtDelta)), i, 0)
                Next
        End Select
        ' The X axis starts at stepStart with timeResolution spacing and unit "S", matching the
        ' grid GenerateStep built, so outputStart and outputStop are in the same time units.
        Dim preSliceWaveform = New Waveform(New XData("S", stepStart, timeResolution), New YData(waveformName, notation, deviceResponseInTime.ToArray))
        error_ = preSliceWaveform.Slice(outputStart, outputStop, timeDomainWaveform)
        If error_ Then
            Return error_
        End If
        ' Reaching here means Slice returned its success code, which is returned unchanged.
        Return error_
    End Function

    ''' <summary>
    ''' Maps a voltage waveform to impedance, then applies a linear correction chosen so the average
    ''' over the first reference_region samples becomes exactly system_z0: with reference average R,
    ''' chi * R + (system_z0 - R) / 2 = system_z0. For R = 90 and system_z0 = 100, chi = 1.0556 and
    ''' the offset is 5, so 90 maps to 100 and 110 maps to about 121.1.
    ''' </summary>
    Public Function volts_to_ohms(volts As Waveform, reference_region As Integer, ByRef corrected_impedance As Waveform, Optional ByVal input_amplitude As Double = 1, Optional ByVal system_z0 As Double = 100, Optional corr_factor As Double = 0.9) As WaveformErrors
        ' given a time-domain voltage waveform, [volts], along with the incident wavefront amplitude, [input_amplitude], correction factor, [corr_factor], system characteristic resistance [system_z0], reference region [reference_region], ( beginning step of voltage waveform and amplitude ) [firstStepValue]
        ' this function returns the time-domain impedance waveform, corrected_impedance
        '      corrected_impedance is impedance
        '      volts is a time-domain waveform
        Dim centerOffset As Double = volts.Y.primaryData.Max + volts.Y.primaryData.Min
        ' Subtracting half of (max + min) centres the trace on zero, e.g. a 0.2 to 0.6 V trace
        ' becomes -0.2 to 0.2 V, before the reflection formula is applied.
        volts = volts - centerOffset / 2.0
        Dim impedance As New Waveform
        ' Impedance = system_z0 * corr_factor * (A + v) / (A - v) point by point; with A = 1, v =
        ' 0.1, z0 = 100 and corr 0.9 this is 90 * 1.1 / 0.9 = 110, and v equal to A divides by
        ' zero.
        impedance = system_z0 * corr_factor * (input_amplitude + volts) / (input_amplitude - volts)
        Dim reference_average As Double
        ' reference_region must lie between 1 and the number of points: Array.Copy throws past the
        ' end, and with 0 the empty array makes Average throw InvalidOperationException.
        Dim ref_array(reference_region - 1) As Double
        Array.Copy(impedance.Y.primaryData, ref_array, reference_region)
        reference_average = ref_array.Average
        Dim EquivalentImpedance = (system_z0 - reference_average) / 2.0
        Dim chi = 0.5 * (1 + system_z0 / reference_average)
        corrected_impedance = chi * impedance + EquivalentImpedance
        Return WaveformErrors.NoError
    End Function


    ''' <summary>
    ''' Builds a logistic step y(t) = A / (b + c * exp(-beta * t)) + offset on a linspace time grid,
    ''' with beta chosen so the curve rises from percentLow to percentHigh of A / b in exactly
    ''' riseTime. Percentages must lie in 0..100 with low not above high; otherwise a one-element
    ''' array and PercentOutOfRange come back.
    ''' </summary>
    Public Function GenerateStep(timeResolution As Double, waveformStart As Double, waveformStop As Double, stepAmplitude As Double, bCoefficient As Double, cCoefficient As Double, voltageOffset As Double, riseTime As Double, ByRef returnStepArray As ILArray(Of Double), Optional percentHigh As Double = 90, Optional percentLow As Double = 10) As WaveformErrors
        If (percentHigh < 0 OrElse percentHigh > 100 OrElse percentLow < 0 OrElse percentLow > 100) OrElse percentLow > percentHigh Then
            returnStepArray = New Double(0) {}
            Return WaveformErrors.PercentOutOfRange
        End If

        ' Solving A / (b + c * e) = p * A / b for e = exp(-beta * t) gives the C1 values below.
        ' With A = 0.4, b = 1, c = 1 at 90/10 the levels are 0.36 and 0.04, C1close = 0.111 and
        ' C1open = 9, so beta = 4.394 / riseTime and the 50 % point falls at t = 0.
        Dim percentHighND As Double = percentHigh / 100 * (stepAmplitude / bCoefficient)
        Dim percentLowND As Double = percentLow / 100 * (stepAmplitude / bCoefficient)
        Dim C1close As Double = (stepAmplitude - percentHighND * bCoefficient) / percentHighND / cCoefficient
        Dim C1open As Double = (stepAmplitude - percentLowND * bCoefficient) / percentLowND / cCoefficient
        ' percentLow = 0 or percentHigh = 100 pass the range check but make one C1 infinite or
        ' zero, so beta becomes infinite; percentLow equal to percentHigh gives beta = 0 and a
        ' flat curve at A / (b + c).
        Dim BetaCoeff As Double = -(Log(C1close) - Log(C1open)) / riseTime

        ' The point count (stop - start) / resolution + 1 puts both end times on the grid, e.g. 0
        ' to 10 ns at 10 ps gives 1001 samples.
        Dim time As Double() = ILNumerics.ILMath.linspace(waveformStart, waveformStop, (waveformStop - waveformStart) / timeResolution + 1).T.ToArray()

        Dim stepArray As Double() = New Double(time.Length - 1) {}
        For i As Integer = 0 To stepArray.Length - 1
            stepArray(i) = stepAmplitude / (bCoefficient + cCoefficient * Exp(-BetaCoeff * time(i))) + voltageOffset
        Next
        returnStepArray = stepArray
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Pads the step to a window of 1 / (2 * df) seconds and removes the straight line between its
    ''' end values. It also builds a mirrored 2N-sample copy, and both are FFT'd and normalised. Bin
    ''' k of the N-point spectrum is then written into index 2k of the 2N-point spectrum, which is
    ''' returned. An input longer than the window returns WindowNumPointsLow.
    ''' </summary>
    Private Function NicolsonGans(timeResolution As Double, voltageInTime As ILArray(Of Double), frequencyResolution As Double, ByRef returnNicGansArray As ILArray(Of complex)) As WaveformErrors
        '/////////////////////////////////////////////////////////////
        '///////  Procedure for Computing Algorithm ////////
        Dim error_ As WaveformErrors
        '  Input df (frequencyResolution), dt (timeResolution), and tf (timeDomainSignal)
        '    1. Pad time-domain with points as defined by below equations:
        '        Found the time at the window end ( given as 1/(2*df) ) necessary for computing deconvolution
        '        The below calculations and conversions are done to determine the number of points needed to be added to sample this window length
        Dim windowEndTime_sec As Double = 1 / (2 * (frequencyResolution * 1000000000)) ' seconds
        ' Int(Round(...)) gives the window's sample count; df = 0.01 GHz gives 1 / (2 * 1e7) = 50
        ' ns, which at 10 ps resolution is 5000 samples.
        Dim windowSize As Integer = Int(Round(windowEndTime_sec / timeResolution)) ' number of points over a specific span of time
        '        The number of points computed in the above formula might be less than the number of points in the input time domain file, i.e., too many points in the time-domain signal:
        If Not (windowSize < voltageInTime.Length) Then
            Dim numPointsToAdd As Integer = 0 ' init var
            ' A 1001-point step in a 5000-sample window gets 3999 extra points, each equal to the
            ' mean of its last 10 samples, so the padded length equals windowSize exactly; an
            ' input already at windowSize gets none.
            numPointsToAdd = windowSize - voltageInTime.Length ' # of points
            error_ = PaddingPoints(voltageInTime, numPointsToAdd, voltageInTime) ' -- the padded waveform
            If error_ Then
                Return error_
            End If
        Else
            Return WaveformErrors.WindowNumPointsLow
        End If
        '   2. After we have the adjusted time domain signal, vadj(t), we can now compute vrefl(t):
        '      To compute vrefl(t), take the adjusted signal and shift by a time equivalent to the window end to preserve the starting point properly in the deconvolution. Then subtract the original unshifted adjuest signal from the time-shifted adjusted signal. Since for all passive, non-amplifying transmission lines, this must be causal, the resulting waveform after subtraction will contain causal information for the first 1/2 of the vector and (in theory) all zeros in the second 1/2 (the acausal, negative time part).
        '        Time-shift stimulus by windowSize
        Dim voshift As ILArray(Of Double) = ILMath.linspace(voltageInTime.GetValue(0), voltageInTime.GetValue(voltageInTime.Length - 1), windowSize).T
        '        The vreflshifted(t) of interest is the difference between the shifted waveform and the original waveform (now vadj(t))
        Dim vreflshifted As ILArray(Of Double) = voltageInTime - voshift
        '        The vrefl(t) of interest is the concatenated vreflshifted(t) and the vector of "voltageInTime + voltageInTime.GetValue(0) + voltageInTime.GetValue( windowSize - 1 ) - voreflshfited":
        '         NOTE:  The -1 is required since we are using linear interpolation and the above linspace is INCLUSIVE
        Dim vrefl As ILArray(Of Double) = ILMath.vertcat(voltageInTime, (voltageInTime.GetValue(0) + voltageInTime.GetValue(windowSize - 1) - voltageInTime))

        '   3. Now, lets compute the frequency-domain representation of vs:
        Dim Vs As ILArray(Of complex) = ILMath.fft(vreflshifted)
        '         The division is required for normailzation of the waveform since in time-domain, we take 1/(2*numPoints) times the sum of the waveform's points
        ' The for loop below implements a normailzation step 
        '        Vs = 1/N*Vs[0], ..., 1/N*VS[N-1]
        For ii As Integer = 0 To Vs.Length - 1
            ' Each FFT is scaled by its own length: Vs by windowSize here and Vp by 2 * windowSize
            ' below.
            Vs.SetValue(New complex(Vs.GetValue(ii, 0).real / windowSize, Vs.GetValue(ii, 0).imag / windowSize), ii, 0)
        Next ii
        ' vrefl has 2 * windowSize samples: the padded step followed by its mirror v0 + v[end] -
        ' v, which runs from the end value back to the start value, so the doubled sequence joins
        ' itself with no jump at either seam.
        Dim Vp As ILArray(Of complex) = ILMath.fft(vrefl)
        '         The division is required for normailzation of the waveform since in time-domain, we take 1/(2*numPoints) times the sum of the waveform's points
        ' The for loop below implements a normailzation step 
        ' (we have to extract thenormalziation ((increase vector length by factor of 2 (y-axis) and same amount (x-axis)) which contains acausal 
        '          information which doesn't lie inside the window of interest
        '          based upon the definition below
        '        Vp = 1/2N*Vp[0], ..., 1/2N*Vp[N-1]
        For ii As Integer = 0 To Vp.Length - 1
            Vp.SetValue(New complex(Vp.GetValue(ii, 0).real / (2 * windowSize), Vp.GetValue(ii, 0).imag / (2 * windowSize)), ii, 0)
        Next ii

        '    6. Finally, to compute Zo:
        '
        '        _ 
        '       Vp  zo    zo
        '      ---*--- + ----
        '       Vs   2    2
        '
        '        Need to pull out the 2*N times Vs and Vp CORRECTLY:
        '        Put Vs and Vp in so that Vp[0] has Vs[0] and Vp[1] has the 2*N times Vs[1], etc.:
        '       _ 
        '       Vp  2*N*Vp[0], Vs[0], 2*N*Vp[1], Vs[1], ..., 2*N*Vp[N-1], Vs[N-1]     
        '      ---* ------------------------------------------------------------- 
        '       Vs                                  Vs
        '
        For ii As Integer = 0 To Vs.Length - 2
            ' Writes Vs bin ii + 1 into Vp index 2 * (ii + 1), e.g. Vs(1) to Vp(2) and Vs(2) to
            ' Vp(4), so even indices carry the N-point spectrum and odd indices keep the 2N-point
            ' values.
            Vp.SetValue(Vs.GetValue(ii + 1), (ii + 1) * 2)
        Next ii
        returnNicGansArray = Vp
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Multiplies the first spectrum by the second one bin behind, zeroes the top bins, keeps only
    ''' bin 0 and odd bins through ExtractGansTerms, and rescales by the first array's length. It
    ''' returns ILMath.ifftsym of the result, which treats the spectrum as conjugate-symmetric and
    ''' yields a real array.
    ''' </summary>
    Private Function StepAndTransferFunctionIFFT(voltageInComplexArray As ILArray(Of complex), transferFunctionComplex As ILArray(Of complex), ByRef returnVOutInTime As ILArray(Of Double)) As WaveformErrors
        '    7.  The last step is to compute a N-point iFFT on zoInFrequency to give us our zo(t).
        Dim zoInFrequency As ILArray(Of complex) = New complex() {New complex(0, 0)}
        ' Setting the last element sizes the product to the first array's length; entries not
        ' written below stay zero.
        zoInFrequency.SetValue(New complex(0, 0), {voltageInComplexArray.Length - 1, 0})

        For ii As Integer = 1 To transferFunctionComplex.Length - 1
            ' Bin ii of the first array meets bin ii - 1 of the second, e.g. product(1) = first(1)
            ' * second(0); bin 0 keeps its zero.
            zoInFrequency.SetValue(voltageInComplexArray.GetValue(ii, 0) * transferFunctionComplex.GetValue(ii - 1, 0), ii, 0)
        Next ii
        ' Multiplying by a zero complex clears the tail from index length1 - length2 - 1 upward;
        ' with 10000 and 201 entries that is indices 9798 to 9999.
        For ii As Integer = voltageInComplexArray.Length - transferFunctionComplex.Length - 1 To voltageInComplexArray.Length - 1
            zoInFrequency.SetValue(voltageInComplexArray.GetValue(ii, 0) * New complex(0, 0), ii, 0)
        Next ii
        Dim ZppZs As ILArray(Of complex) = New complex() {New complex(0, 0)}
        ' zoInFrequency is rebuilt below from ZppZs, so both the odd-bin selection and the
        ' rescaling act on the product.
        ExtractGansTerms(zoInFrequency, ZppZs)
        ' need to normalize the output vector as the transfer function is ( Vp / Vs  and Vs is not length N, but is 2 * N long )
        For ii As Integer = 0 To zoInFrequency.Length - 1
            Dim tempReal As Double = ZppZs.GetValue(ii, 0).real
            Dim tempImaginary As Double = ZppZs.GetValue(ii, 0).imag
            ' Each kept bin is multiplied by the first array's length, e.g. by 10000 for a
            ' 10000-entry spectrum.
            tempReal = tempReal * voltageInComplexArray.Length
            tempImaginary = tempImaginary * voltageInComplexArray.Length
            zoInFrequency.SetValue(New complex(tempReal, tempImaginary), ii, 0)
        Next ii
        ' The inverse transform has the first array's length, so the time response has as many
        ' samples as the step spectrum.
        Dim zoInTime As ILArray(Of Double) = ILMath.ifftsym(zoInFrequency)
        returnVOutInTime = zoInTime
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Returns an array the same length as the input that keeps bin 0 and every odd bin and zeroes
    ''' every even bin from 2 up, e.g. [a, b, c, d, e] becomes [a, b, 0, d, 0].
    ''' </summary>
    Private Sub ExtractGansTerms(inputComplexArray As ILArray(Of complex), ByRef returnGansExtracted As ILArray(Of complex))
        Dim Vp As ILArray(Of complex) = New complex() {inputComplexArray.GetValue(0, 0)}
        Vp.SetValue(New complex(0, 0), inputComplexArray.Length - 1, 0)
        For ii As Integer = 1 To inputComplexArray.Length - 1
            ' ii Mod 2 converts to Boolean, so the 1 left by odd indices reads as True.
            If ii Mod 2 Then
                Vp.SetValue(inputComplexArray.GetValue(ii, 0), ii, 0)
            Else
                Vp.SetValue(New complex(0, 0), ii, 0)
            End If
        Next ii
        returnGansExtracted = Vp
    End Sub

    ''' <summary>
    ''' Appends numPointsToBeAdded copies of the mean of the last numberPointsToAverage samples, so
    ''' the padded step stays flat at its settled level. The array must already hold at least
    ''' numberPointsToAverage samples, since the copy loop starts at index length -
    ''' numberPointsToAverage. Negative counts return InvalidNumPoints.
    ''' </summary>
    Public Function PaddingPoints(existingArray As ILArray(Of Double), numPointsToBeAdded As Integer, ByRef returnPaddedArray As ILArray(Of Double), Optional numberPointsToAverage As Integer = 10) As WaveformErrors
        If numberPointsToAverage < 1 OrElse numPointsToBeAdded < 0 Then
            Return WaveformErrors.InvalidNumPoints
        End If

        Dim numExistingElements As Integer = existingArray.Length
        Dim averagingPoints As ILArray(Of Double) = New Double(0) {}
        ' Writing index numberPointsToAverage - 1 grows the buffer to that many rows before the
        ' loop fills it.
        averagingPoints.SetValue(0, numberPointsToAverage - 1, 0)
        For ii As Integer = numExistingElements - numberPointsToAverage To numExistingElements - 1
            ' Index ii - (length - count) maps the tail onto slots 0..count - 1; for 1001 samples
            ' and count 10, samples 991..1000 fill slots 0..9.
            averagingPoints.SetValue(existingArray.GetValue(ii, 0), ii - ( numExistingElements - numberPointsToAverage ), 0)
        Next ii
        Dim averageOfPoints As Double = averagingPoints.Average
        ' linspace from the average to itself yields a constant row, transposed to a column so
        ' vertcat stacks it under the existing column.
        existingArray = ILMath.vertcat(existingArray, ILMath.linspace(averageOfPoints, averageOfPoints, numPointsToBeAdded).T)
        returnPaddedArray = existingArray
        Return WaveformErrors.NoError
    End Function

    ' used to convert ADS data (modes) into single-ended representation
    ' Note that mode 1 = d, 2 = c, 3 = e, and 4 = s
    ' --- sParameters is a pointer to the WaveformCollection object containing all the s-parameters necessary for the balanced to single-ended conversion ---
    ' --- balancedMode is an array of 4 balancedMode to use in the balanced to single-ended conversion (order matters!) ---
    ' --- balancedModeType is the type of mode conversion to use ---
    ' --- waveformReturnType is the units the returned waveform will give either volts or dB (others soon to come; like step) ---
    ' --- frequencyCheck is a pointer to a frequency waveform to check if each balancedMode has the same frequency data (so it knows how to map the frequency data) ---
    ' --- returnBalancedWaveform is a variable returned back with sole balanced-mode data (opposed to magnitude and phase in separate waveforms) ---
    ' *** NOTE ***
    ' Balanced mode is either simply dB or volts (ie db will be a waveform in dB, NOT tacked on with phase)
    Public Function CalcBalancedData(sParameters As WaveformCollection, balancedBalancedMode As Integer(), balancedType As BalMeasurement,
                                 waveformReturnType As FrequencyReturnType, waveformName As String, ByRef returnBalancedWaveform As Waveform) As WaveformErrors

        ' Check to ensure we have 4 balancedMode
        If balancedBalancedMode.Length <> 4 Then
            ' Four ports feed the selected 2x2 block, so any other count returns
            ' InvalidNumBalancedPorts before any lookup.
            Return WaveformErrors.InvalidNumBalancedPorts
        End If

        ' Get the mode data (d = 1, c = 2, e = 3, s = 4)
        Dim modeString = Int(CInt(balancedType)).ToString.ToCharArray
        ' The enum value's decimal digits carry the measurement: the first digit picks the sign
        ' pattern below (1 to 4) and the next two pick the block, so a value of 312 gives pattern
        ' 3 and modeInt 12. The value needs at least three digits, or modeString(2) is out of
        ' range.
        Dim modeInt = CInt(Int(modeString(1) & modeString(2)))

        ' Initialize to NoError
        Dim returnError = WaveformErrors.NoError

        ' Get the modal-test points, alter depending on which balanced type
        Dim sParams As String() = {""}
        ' Each block names four S-parameters as "S" & row & "_" & col; with ports {1, 2, 3, 4},
        ' case 12 gives S1_3, S2_3, S1_4, S2_4. Any other modeInt leaves the one-element {""}
        ' array, so reading sParams(1) in the Try below throws and PortDoesNotExist is returned.
        Select Case modeInt
            Case 11
                sParams = {"S" & balancedBalancedMode(0) & "_" & balancedBalancedMode(0), "S" & balancedBalancedMode(1) & "_" & balancedBalancedMode(0),
                       "S" & balancedBalancedMode(0) & "_" & balancedBalancedMode(1), "S" & balancedBalancedMode(1) & "_" & balancedBalancedMode(1)}
            Case 12
                sParams = {"S" & balancedBalancedMode(0) & "_" & balancedBalancedMode(2), "S" & balancedBalancedMode(1) & "_" & balancedBalancedMode(2),
                       "S" & balancedBalancedMode(0) & "_" & balancedBalancedMode(3), "S" & balancedBalancedMode(1) & "_" & balancedBalancedMode(3)}
            Case 21
                sParams = {"S" & balancedBalancedMode(2) & "_" & balancedBalancedMode(0), "S" & balancedBalancedMode(3) & "_" & balancedBalancedMode(0),
                       "S" & balancedBalancedMode(2) & "_" & balancedBalancedMode(1), "S" & balancedBalancedMode(3) & "_" & balancedBalancedMode(1)}
            Case 22
                sParams = {"S" & balancedBalancedMode(2) & "_" & balancedBalancedMode(2), "S" & balancedBalancedMode(3) & "_" & balancedBalancedMode(2),
                       "S" & balancedBalancedMode(2) & "_" & balancedBalancedMode(3), "S" & balancedBalancedMode(3) & "_" & balancedBalancedMode(3)}
        End Select

        ' Get waveform information from the collection to later be converted
        ' Try waveform to see if ports exists
        Dim sP1R As ILArray(Of Double) = New Double(0) {}
        Dim sP1I As ILArray(Of Double) = New Double(0) {}
        Dim sP2R As ILArray(Of Double) = New Double(0) {}
        Dim sP2I As ILArray(Of Double) = New Double(0) {}
        Dim sP3R As ILArray(Of Double) = New Double(0) {}
        Dim sP3I As ILArray(Of Double) = New Double(0) {}
        Dim sP4R As ILArray(Of Double) = New Double(0) {}
        Dim sP4I As ILArray(Of Double) = New Double(0) {}

        ' Any exception while fetching the four waveforms, such as a missing name, becomes
        ' PortDoesNotExist; the four must share one length for the element-wise sums below.
        Try
            sP1R = sParameters(sParams(0)).Y.primaryData
            sP1I = sParameters(sParams(0)).Y.secondaryData

            sP2R = sParameters(sParams(1)).Y.primaryData
            sP2I = sParameters(sParams(1)).Y.secondaryData

            sP3R = sParameters(sParams(2)).Y.primaryData
            sP3I = sParameters(sParams(2)).Y.secondaryData

            sP4R = sParameters(sParams(3)).Y.primaryData
            sP4I = sParameters(sParams(3)).Y.secondaryData
        Catch ex As Exception
            Return WaveformErrors.PortDoesNotExist
        End Try

        ' Do mode calculations with single-ended data
        Dim re As ILArray(Of Double) = New Double(0) {}
        Dim im As ILArray(Of Double) = New Double(0) {}

        ' Each pattern is half a signed sum of the four terms, applied to real and imaginary parts
        ' separately. With real values S1 = 0.5, S2 = 0.1, S3 = 0.1, S4 = 0.5, pattern 1 gives 0.5
        ' * (0.5 - 0.1 - 0.1 + 0.5) = 0.4 and pattern 2 gives 0. A first digit outside 1..4 leaves
        ' re and im as one-element zero arrays.
        If Val(modeString(0)) = 1 Then
            ' balanced = 0.5 * (1,-1,-1,1) x S_ij
            re = 0.5 * (sP1R - sP2R - sP3R + sP4R)
            im = 0.5 * (sP1I - sP2I - sP3I + sP4I)
        ElseIf Val(modeString(0)) = 2 Then
            ' common = 0.5 * (1,1,-1,-1) x S_ij
            re = 0.5 * (sP1R + sP2R - sP3R - sP4R)
            im = 0.5 * (sP1I + sP2I - sP3I - sP4I)
        ElseIf Val(modeString(0)) = 3 Then
            ' Mode - 1,-1,1,-1
            re = 0.5 * (sP1R - sP2R + sP3R - sP4R)
            im = 0.5 * (sP1I - sP2I + sP3I - sP4I)
        ElseIf Val(modeString(0)) = 4 Then
            ' Mode - 1,1,1,1
            re = 0.5 * (sP1R + sP2R + sP3R + sP4R)
            im = 0.5 * (sP1I + sP2I + sP3I + sP4I)
        End If

        ' Select the waveform return type
        Select Case waveformReturnType
            ' dB output stores 20 * log10(|S|) as primary data and atan2(im, re) in degrees as
            ' secondary data; |S| = 0.1 gives -20 dB, and a zero magnitude gives negative
            ' infinity.
            Case FrequencyReturnType.LogMagDegrees

                ' Create storage arrays
                Dim magnitudeData As ILArray(Of Double) = New Double(0) {}
                Dim phaseData As ILArray(Of Double)
                ' Loop through all the impedence points
                magnitudeData.SetValue(0, re.Length - 1, 0)
                For i As Int32 = 0 To re.Length - 1
                    magnitudeData.SetValue((20 * ILMath.log10(ILMath.sqrt(re.GetValue(i, 0) ^ 2 + im.GetValue(i, 0) ^ 2))), i, 0)
                Next

                ' Get the phase difference information
                phaseData = ILMath.atan2(im, re) * (180 / ILMath.pi)

                ' Store the magnitude information
                returnBalancedWaveform = New Waveform(New XData(sParameters.X.Units, sParameters.X.Start, sParameters.X.Delta),
                                                      New YData(waveformName, "dB", magnitudeData.ToArray, "Angle", phaseData.ToArray))

            ' Any other return type keeps the real and imaginary parts. In both branches the X
            ' axis is copied from the collection's own X units, start and delta.
            Case Else
                ' Store the waveform information
                returnBalancedWaveform = New Waveform(New XData(sParameters.X.Units, sParameters.X.Start, sParameters.X.Delta),
                                                      New YData(waveformName, "Real", re.ToArray, "Imag", im.ToArray))

        End Select

        ' If we finish, there was no error
        Return WaveformErrors.NoError
    End Function

    ' Calculates the group delay using the de-embedded S-Parameters (or S-Parameters for unbalanced)
    ' --- sParameter is the single-ended S-Parameter to convert (could be a mode but would need to be calculated first) ---
    ' --- returnWfm is a variable returned back containing the group delay data ---
    Public Function GroupDelay(sParameter As Waveform, ByRef returnWfm As Waveform) As WaveformErrors

        ' Create a phase waveform
        Dim phaseParameter As New Waveform

        ' Check to see if complex or magnitude/phase waveform
        If sParameter.IsComplex Then
            ' Complex data is converted with UnwrappedPhase; otherwise only a single-trace
            ' waveform whose primary units contain "DEG" is accepted, and anything else returns
            ' InvalidNumPoints.
            phaseParameter = sParameter.UnwrappedPhase
        Else
            If sParameter.Y.primaryUnits.ToUpper.Contains("DEG") AndAlso IsNothing(sParameter.Y.secondaryData) Then
                phaseParameter = sParameter
            Else
                Return WaveformErrors.InvalidNumPoints
            End If
        End If

        ' Used to try and get into hertz/secs for phase centric waveforms, assume 1 if the frequency information is correct
        Dim timeMultiplier As Double = 1
        ' The X unit, compared case-insensitively, scales the X step to hertz: kHz times 1e3, MHz
        ' times 1e6, GHz times 1e9; Hz is left as is and any other unit returns XDataIncompatible.
        If phaseParameter.X.Units.ToUpper = "HZ" Then
        ElseIf phaseParameter.X.Units.ToUpper = "KHZ" Then
            timeMultiplier = 1000
        ElseIf phaseParameter.X.Units.ToUpper = "MHZ" Then
            timeMultiplier = 1000000
        ElseIf phaseParameter.X.Units.ToUpper = "GHZ" Then
            timeMultiplier = 1000000000
        Else
            Return WaveformErrors.XDataIncompatible
        End If

        ' Loops through all of the data and calculates the derivative of the phase
        Dim delayData As Double() = New Double(phaseParameter.Y.NumberPoints - 1) {}
        ' Delay is -dPhase / (360 * dF) seconds, times 1e9 for ns. A phase drop of 36 degrees
        ' across a 100 MHz step gives -(-36) / (360 * 1e8) = 1e-9 s, stored as 1 ns.
        Dim toDegrees As Double = timeMultiplier * phaseParameter.X.Delta * 360

        For i As Integer = 1 To phaseParameter.NumberPoints - 1
            Dim dY As Double = phaseParameter.Y.primaryData(i) - phaseParameter.Y.primaryData(i - 1)
            ' Forward differences fill indices 0..N-2 and the last entry copies its neighbour, so
            ' the waveform needs at least two points.
            delayData(i - 1) = -((dY / (toDegrees))) * 1000000000
        Next

        ' Need to fix last element to stop edge effects
        delayData(phaseParameter.Y.NumberPoints - 1) = delayData(phaseParameter.Y.NumberPoints - 2)

        ' Store the group delay information in the return 
        ' Get the name of the group delay using FD and removing references to balanced
        returnWfm = New Waveform(New XData(phaseParameter.X.Units, phaseParameter.X.Start, phaseParameter.X.Delta),
                                 New YData(phaseParameter.Y.name.Split("*"c)(0), "ns", delayData))

        Return WaveformErrors.NoError
    End Function

    ' Calculates the group delay using the de-embedded S-Parameters (or S-Parameters for unbalanced) along the first two points in the S-Parameter waveform
    ' --- sParameter is the single-ended S-Parameter to convert (could be a mode but would need to be calculated first) ---
    ' --- delay is a variable returned back containing the group delay between the two points ---
    Public Function GroupDelayPoint(sParameter As Waveform, ByRef delay As Double) As WaveformErrors

        ' Create a phase waveform
        Dim phaseParameter As New Waveform

        ' Check to see if complex or magnitude/phase waveform
        If sParameter.IsComplex Then
            ' Same phase selection and hertz scaling as GroupDelay, but only the first two samples
            ' are used and a single delay value is returned.
            phaseParameter = sParameter.UnwrappedPhase
        Else
            If sParameter.Y.primaryUnits.ToUpper.Contains("DEG") AndAlso IsNothing(sParameter.Y.secondaryData) Then
                phaseParameter = sParameter
            Else
                Return WaveformErrors.InvalidNumPoints
            End If
        End If

        ' Used to try and get into hertz/secs for phase centric waveforms, assume 1 if the frequency information is correct
        Dim timeMultiplier As Double = 1
        If phaseParameter.X.Units.ToUpper = "HZ" Then
        ElseIf phaseParameter.X.Units.ToUpper = "KHZ" Then
            timeMultiplier = 1000
        ElseIf phaseParameter.X.Units.ToUpper = "MHZ" Then
            timeMultiplier = 1000000
        ElseIf phaseParameter.X.Units.ToUpper = "GHZ" Then
            timeMultiplier = 1000000000
        Else
            Return WaveformErrors.XDataIncompatible
        End If

        ' Calculates the derivative of the phase between the first two points
        Dim delayData As Double() = New Double(phaseParameter.Y.NumberPoints - 1) {}
        Dim toDegrees As Double = timeMultiplier * phaseParameter.X.Delta * 360

        ' A phase of 10 degrees at the first point and -26 degrees at the second, 100 MHz apart,
        ' gives -(-36) / (360 * 1e8) * 1e9 = 1 ns.
        Dim dY As Double = phaseParameter.Y.primaryData(1) - phaseParameter.Y.primaryData(0)
        delay = -((dY / (toDegrees))) * 1000000000

        Return WaveformErrors.NoError
    End Function

    ' Perform a moving average (MA) calculation for smoothing
    ' --- wfm is the Waveform to average ---
    ' --- width is the width (or window) of the MA (must be positive and odd (if even, then will subtract 1 to ensure)) ---
    ' --- returnWaveform is the averaged Waveform ---
    Public Function CentralMovingAverage(wfm As Waveform, width As Integer, ByRef returnWaveform As Waveform) As WaveformErrors
        ' Checks if complex
        If wfm.IsComplex Then
            ' Only real single-trace data is averaged; complex input returns Complex.
            Return WaveformErrors.Complex
        End If

        ' Check that the width is positive
        If width < 1 Then
            Return WaveformErrors.WidthMustBePositive
        End If

        ' An even width is reduced to the next odd value, so 4 becomes 3 and the window stays
        ' centred on each point.
        If width Mod 2 = 0 Then
            width -= 1
        End If

        ' Check that waveform length is acceptable
        If wfm.NumberPoints \ width < 4 Then
            Return WaveformErrors.WidthTooLarge
        ElseIf width = 1 Then
            returnWaveform = wfm
            Return WaveformErrors.NoError
        End If

        Dim yName As String = wfm.Y.name & " AVE " & width.ToString
        Dim yUnit As String = wfm.Y.primaryUnits
        Dim yData = New Double(wfm.NumberPoints - 1) {}
        Dim i As Integer

        ' w is the half width, 2 for width 5.
        Dim w As Integer = width \ 2
        Dim total As Double = 0.0
        Dim myWidth As Integer = width

        ' Priming total with the first w samples lets the loop add exactly one new sample per
        ' step.
        For i = 0 To w - 1
            total += wfm.Y.primaryData(i)
        Next

        ' Running sum: each step adds the sample w ahead and drops the one w + 1 behind, and near
        ' either end myWidth counts only the samples actually summed. For width 5, y(0) is the
        ' mean of x0..x2, y(1) the mean of x0..x3, y(2) onward the full five-point mean, and the
        ' last two outputs average the last four and the last three samples.
        For i = 0 To wfm.Y.primaryData.Length - 1
            myWidth = width
            If i - w > 0 Then
                total -= wfm.Y.primaryData(i - w - 1)
            ElseIf i + w < wfm.Y.primaryData.Length - 1 Then
                myWidth = width - Abs(i - w)
            End If

            If i + w < wfm.Y.primaryData.Length Then
                total += wfm.Y.primaryData(i + w)
            ElseIf i - w > 0 Then
                myWidth = width - Abs(wfm.Y.primaryData.Length - i - w - 1)
            End If
            yData(i) = total / myWidth
        Next

        ' Generate the return Waveform information
        returnWaveform = New Waveform(wfm.X, New YData(yName, yUnit, yData))

        ' We successfully did the MA calc, so return NoError
        Return WaveformErrors.NoError
    End Function

    ' Convolve Waveform
    ' --- wfm is the given waveform to convolve ---
    ' --- filter is the discrete filter to convolve over the Waveform ---
    ' --- mode determines the convolution mode (FilterMode.Same, FilterMode.Valid, FilterMode.Full) ---
    ' --- convolvedWaveform is the waveform returned ---
    Public Function Convolve(wfm As Waveform, filter As Double(), mode As FilterMode, ByRef convolvedWaveform As Waveform) As WaveformErrors
        ' Checks if complex
        If wfm.IsComplex Then
            Return WaveformErrors.Complex
        End If

        ' Perform a direct form convolution
        Dim convolvedData = New Double(0) {}
        ' The result keeps the input's X data and Y name and units, whatever length the chosen
        ' mode returns.
        Dim error_ = Convolve(wfm.Y.primaryData, filter, mode, convolvedData)

        If error_ <> WaveformErrors.NoError Then
            Return error_
        End If

        ' Store the new Waveform
        convolvedWaveform = New Waveform(wfm.X, New YData(wfm.Y.name, wfm.Y.primaryUnits, convolvedData))

        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Trims zero taps from both ends of the filter and pads the data at each end with copies of
    ''' its end samples. It then sums filter taps times samples in a centred window around every
    ''' padded index and cuts the result by mode. The filter needs at least one nonzero tap, or the
    ''' trimming loops index past its end. Taps are applied in stored order without reversal, which
    ''' matches convolution for symmetric filters.
    ''' </summary>
    Public Function Convolve(data As Double(), filter As Double(), mode As FilterMode, ByRef convolvedArray As Double()) As WaveformErrors
        ' Check if we have a zero at the beginning
        Dim filterOffset As Integer
        Dim i As Integer
        Dim j As Integer
        ' [0, 0, 1, 2, 1, 0] loses its two leading zeros here and its trailing zero below, ending
        ' as [1, 2, 1].
        If filter(0) = 0.0 Then
            ' Alter the filter offset
            filterOffset = 1

            ' Find where the filter is non-zero
            While filter(filterOffset) = 0.0
                filterOffset += 1
            End While

            ' Now create a new filter array
            Dim tempFilter = New Double(filter.Length - filterOffset - 1) {}

            ' Store all data into the new filter array
            Array.Copy(filter, filterOffset, tempFilter, 0, tempFilter.Length)

            ' Reset filter to the new smaller filter
            filter = tempFilter
        End If

        ' Check if we have zero's at the end
        If filter(filter.Length - 1) = 0.0 Then
            ' Find where the filter is non-zero
            Dim nonZeroIndexGuy As Integer = 1
            While filter(filter.Length - nonZeroIndexGuy) = 0.0
                nonZeroIndexGuy += 1
            End While

            ' ReDim Preserve to upper bound Length - nonZeroIndexGuy keeps every tap up to the
            ' last nonzero one; in the example 4 - 2 = 2 keeps three taps.
            ReDim Preserve filter(filter.Length - nonZeroIndexGuy)
        End If

        ' Create the offset
        Dim fOffset As Integer = filter.Length \ 2

        ' Create 'x' (padded data)
        Dim xData = New Double(data.Length + filter.Length - 1) {}
        Dim xSize As Integer = xData.Length

        ' Create 'y' (convolved data)
        Dim yData = New Double(xSize - 1) {}
        ' For 5 samples and a 3-tap filter, fOffset = 1 and xData has 8 slots; after the loop
        ' below it reads [d0, d0, d1, d2, d3, d4, d4, d4].
        Array.Copy(data, 0, xData, fOffset, data.Length)

        ' End-point matching for symmetric extension and appending
        For i = 0 To fOffset
            ' Repeating the end samples instead of zero padding keeps a step's levels steady at
            ' both edges of the output.
            xData(i) = data(0)
            xData(xSize - i - 1) = data(data.Length - 1)
        Next

        ' Perform the convolution
        For i = 0 To xData.Length - 1
            ' Create for current iteration of the filter
            Dim temporaryList = New List(Of Double)

            ' Window index j runs from i - fOffset to i + fOffset with tap index j - i + fOffset.
            ' A negative j is reset to 0, so taps that would fall before the array are skipped; at
            ' i = 0 with three taps only taps 1 and 2 are used. The loop also stops at the array
            ' end.
            For j = i - fOffset To i + fOffset
                ' Add the filter guys
                If j < 0 Then
                    j = 0
                End If

                If j >= xSize Then
                    Exit For
                End If

                ' Create the yvalue from the filter responses (Add each component)
                temporaryList.Add(filter(j - i + fOffset) * xData(j))
            Next

            yData(i) = temporaryList.Sum()
        Next

        ' Update our convolved array based on the mode given
        Dim returnConvolvedArray As Double() = New Double(0) {}
        ' Output sizes, traced for 5 samples and 3 taps: Same copies max(5, 3) = 5 values from
        ' yData(1), Valid copies |5 - 3| + 1 = 3 values from yData(2), and Full copies the first
        ' 5 + 3 - 1 = 7. Any other mode returns a single zero.
        Select Case mode
            Case FilterMode.Same
                ' Create the return array of the correct size
                returnConvolvedArray = New Double(Math.Max(data.Length, filter.Length) - 1) {}
                Array.Copy(yData, fOffset, returnConvolvedArray, 0, returnConvolvedArray.Length)
            Case FilterMode.Valid
                ' Create the return array of the correct size
                returnConvolvedArray = New Double(Math.Abs(data.Length - filter.Length)) {}
                Array.Copy(yData, filter.Length - 1, returnConvolvedArray, 0, returnConvolvedArray.Length)
            Case FilterMode.Full
                ' Create the return array of the correct size
                returnConvolvedArray = New Double(data.Length + filter.Length - 2) {}
                Array.Copy(yData, returnConvolvedArray, returnConvolvedArray.Length)
        End Select

        convolvedArray = returnConvolvedArray

        ' Success, so return NoError
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Returns the data extended to padding samples, the new entries all set to the mean of the
    ''' last 5 % of the original samples. For 1000 samples and padding 4096, the last 50 are
    ''' averaged and 3096 copies appended. ReDim Preserve allocates a new array, so the caller's
    ''' array is left as it was. Fewer than 11 samples round N to 0, and Average of the empty
    ''' sequence throws. A padding below the length truncates instead.
    ''' </summary>
    Private Sub TDTWaveformPad(data As Double(), padding As Integer, ByRef paddedData As Double())
        ' Get the number of points, so we can get to the end and generate offset data (in essence adding data at the end
        ' which creates smoother data for convolving
        Dim numberPoints As Integer = data.Length
        Dim N As Integer = CInt(numberPoints * 0.05)

        ' Generate a new offset
        Dim offset As Double = data.Skip(data.Length - N).Average()

        ' Create a new data array
        ' Add the padding value on
        ReDim Preserve data(padding - 1)

        ' Add padding to the end with the offset to ensure smooth data
        For i As Integer = numberPoints To padding - 1
            ' Set the data to the offset
            data(i) = offset
        Next

        ' Copy data to the padData
        paddedData = data
    End Sub

    ' Used to find the time at a given percentage of the voltage swing
    ' --- wfm is the Waveform to search for a percent time ---
    ' --- returnPercentTime is the time at the percentage voltage ---
    ' --- percentReference is the percent of the voltage swing to search for (defaulted to 50) ---
    Public Function TDTPercentTime(wfm As Waveform, ByRef returnPercentTime As Double, Optional percentReference As Integer = 50) As WaveformErrors
        ' Check to ensure that the percent isn't out of range
        If percentReference < 0 Then
            Return WaveformErrors.PercentOutOfRange
        ElseIf percentReference >= 100 Then
            Return WaveformErrors.PercentOutOfRange
        End If

        ' Get the array sign (negative, positive)
        Dim wfmSign As Integer = Math.Sign(wfm.Item(wfm.NumberPoints - 1) - wfm.Item(0))

        ' Get the maximum and minimum voltage
        Dim maxVolts As Double
        Dim minVolts As Double
        wfm.YMax(maxVolts)
        wfm.YMin(minVolts)

        ' A falling edge starts at the maximum, otherwise at the minimum
        Dim startVolts As Double
        ' Falling edges measure down from the maximum and other edges up from the minimum, so a 0
        ' to 0.4 V swing at 50 % targets 0.2 V either way. With equal end samples the sign is 0
        ' and the target is the minimum itself.
        If wfmSign = -1 AndAlso maxVolts > minVolts Then
            startVolts = maxVolts
        Else
            startVolts = minVolts
        End If

        ' Calculate the voltage at the percentage of the swing
        Dim percentVolts As Double = startVolts + wfmSign * percentReference * 0.01 * (maxVolts - minVolts)

        ' Find the time at that voltage
        Dim error_ As WaveformErrors = TDTVoltTime(wfm, returnPercentTime, percentVolts)
        ' A failed search reports NaN rather than a partial time.
        If error_ Then
            returnPercentTime = Double.NaN
        End If

        Return error_
    End Function

    ' Used to find the time at which a Waveform crosses a given voltage
    ' --- wfm1 is the Waveform to search ---
    ' --- returnVoltsTime is the time at the voltage ---
    ' --- volts is the voltage to search for ---
    Public Function TDTVoltTime(wfm1 As Waveform, ByRef returnVoltsTime As Double, Optional volts As Double = 0.5) As WaveformErrors
        ' Init return value
        returnVoltsTime = Double.NaN

        ' Check to ensure that the voltage isn't out of range
        If volts < -5.0 Or volts > 5.0 Then
            Return WaveformErrors.VoltageTooLarge
        End If


        ' Get the array sign (negative, positive)
        Dim wfm1Sign As Integer = Math.Sign(wfm1.Item(wfm1.NumberPoints - 1) - wfm1.Item(0))

        ' crossingIndex 0 marks that no crossing was found, since the search starts at index 1.
        Dim crossingIndex As Integer = 0
        ' Multiplying both sides by the edge sign turns a falling edge into a rising one, so the
        ' same test finds the first pair whose earlier sample is at or below the target and whose
        ' later sample is at or above it, in the edge's direction.
        For vIndex As Integer = 1 To wfm1.NumberPoints - 1
            ' If the sign is negative, we want to look for a negative value of the waveform, so as to get the proper signs for comparison
            If wfm1Sign * wfm1.Item(vIndex - 1) <= wfm1Sign * volts And wfm1Sign * wfm1.Item(vIndex) >= wfm1Sign * volts Then
                crossingIndex = vIndex
                Exit For
            End If
        Next


        ' Check if we found an index
        If crossingIndex = 0 Then
            returnVoltsTime = Double.NaN
            Return WaveformErrors.OutOfRange
        End If

        ' Find the line equation for y = mx + b between the found index and the
        ' previous index
        Dim slope As Double = (wfm1.Y.primaryData(crossingIndex) - wfm1.Y.primaryData(crossingIndex - 1)) / wfm1.X.Delta

        ' Find the time axis value at the found index
        Dim crossingTime As Double = 0
        ' Linear interpolation between the found sample and the one before it. With 10 ps spacing,
        ' 0.1 V then 0.3 V, the later sample at 1.00 ns and a 0.2 V target: slope 2e10 V/s,
        ' intercept 0.3 - 20 = -19.7, and t = 19.9 / 2e10 = 0.995 ns, halfway between the samples.
        wfm1.XValueAtDiscretePoint(crossingIndex, crossingTime)

        'Find the intercept:  intercept = y - slope*x
        Dim intercept As Double = wfm1.Y.primaryData(crossingIndex) - slope * crossingTime

        'Solve y = slope*t + intercept for t at y = volts:
        returnVoltsTime = (volts - intercept) / slope

        Return WaveformErrors.NoError
    End Function

    ' Calculates the skew between two waveforms
    ' --- wfm1 is the 1st pulse  ---
    ' --- wfm2 is the 2nd pulse ---
    ' --- returnSkewValue is the value of the skew  ---
    ' --- percentReference is the percent at which to find times along line to calculate distance along (defaulted to 50) ---
    Public Function CalcTDTSkew(wfm1 As Waveform, wfm2 As Waveform, ByRef returnSkewValue As Double, Optional percentReference As Integer = 50) As WaveformErrors
        ' Calculates the skew between two waveforms
        Dim error_ As WaveformErrors, percentTime1 As Double, percentTime2 As Double

        ' Find the percentTime of the first Waveform
        error_ = TDTPercentTime(wfm1, percentTime1, percentReference)
        ' Either failure returns at once, leaving returnSkewValue as the caller passed it.
        If error_ Then
            Return error_
        End If

        ' Find the percentTime of the second Waveform
        error_ = TDTPercentTime(wfm2, percentTime2, percentReference)
        ' Skew is time1 - time2, positive when wfm1 crosses later: 1.25 ns against 1.20 ns gives
        ' 50 ps.
        If error_ Then
            Return error_
        End If

        ' Skew value
        returnSkewValue = percentTime1 - percentTime2

        ' We found the skew, so return NoError
        Return WaveformErrors.NoError
    End Function

    ' Calculates S-Parameters based on measured and calibration waveforms
    ' --- measuredWfm is the device measured step ---
    ' --- calWfm is the un-DUT'ed step (FTL) ---
    ' --- maxFrequency is the maximum frequency to calculate ---
    ' --- numberPoints is the number of frequency points returned ---
    ' --- newName is the name for the new S-parameter ---
    ' --- returnFrequencyWfm is the variable returned containing the S-Parameter information  ---
    Public Function CalcSParameter(measuredWfm As Waveform, calWfm As Waveform, maxFrequency As Double, numberPoints As Integer, newName As String, ByRef returnFrequencyWfm As Waveform) As WaveformErrors
        Dim sReal As Double()
        Dim sImag As Double()

        ' EPS is an absolute tolerance: the two X deltas must agree within 5e-18, so 1e-12 and
        ' 1.00001e-12, which differ by 1e-17, are rejected.
        Dim EPS = 0.000000000000000005

        ' Check if the deltas are compatible
        If measuredWfm.X.Delta - EPS >= calWfm.X.Delta Or calWfm.X.Delta >= measuredWfm.X.Delta + EPS Then
            Return WaveformErrors.XDataIncompatible
        End If

        ' Init vars
        sReal = New Double(numberPoints - 1) {}
        sImag = New Double(numberPoints - 1) {}
        Dim deltaF As Double
        Dim F0 As Double

        Dim dataLengths As Integer = Math.Max(measuredWfm.NumberPoints, calWfm.NumberPoints)

        ' Check if the Waveform length will accommodate the desired points
        Dim padding As Integer = CInt(Math.Ceiling(numberPoints / (2 * measuredWfm.X.Delta * maxFrequency)))
        ' padding is the sample count whose bin spacing puts numberPoints bins exactly at
        ' maxFrequency: 1000 points at 50 GHz with 1 ps spacing need 1000 / (2 * 1e-12 * 50e9) =
        ' 10000 samples. It must be at least the longer input, else XDataIncompatible.
        If padding < dataLengths Then
            Return WaveformErrors.XDataIncompatible
        End If

        ' Init calWfm and measuredWfm to the class defined waveforms
        Dim measuredNormalizedWfm As Waveform = measuredWfm
        Dim calNormalizedWfm As Waveform = calWfm

        ' Normalize step data
        Dim error_ = NormalizeStep(measuredWfm, 1, measuredNormalizedWfm)
        If error_ Then
            Return error_
        End If

        error_ = NormalizeStep(calWfm, 1, calNormalizedWfm)
        If error_ Then
            Return error_
        End If

        'Number Points has an extra point
        ' Convert Step Data to S-Parameters
        Step2SParam(measuredNormalizedWfm, calNormalizedWfm, numberPoints + 1, padding, sReal, sImag, F0, deltaF)

        ' Re-size the waveform and add a starting point
        For i As Integer = 0 To numberPoints - 1
            ' Step2SParam returned numberPoints + 1 bins; shifting left drops bin 0, so the first
            ' kept bin sits at F0 = deltaF, and the ReDim below trims the duplicated last entry.
            sReal(i) = sReal(i + 1) ' Shift the elements over one
            sImag(i) = sImag(i + 1) ' Shift the elements over one
        Next

        ' Re-set the array to the length of the desired number of points
        ReDim Preserve sReal(numberPoints - 1)
        ReDim Preserve sImag(numberPoints - 1)

        ' Store the new S-Param information in the variable returned (real and imaginary associated with a frequency)
        returnFrequencyWfm = New Waveform(New XData("Hz", F0, deltaF), New YData(newName, "Real", sReal, "Imag", sImag))
        ' Passes no error
        Return WaveformErrors.NoError
    End Function

    ' Normalizes a Waveform back to its steady state value
    ' --- wfm is the Waveform data to normalize  ---
    ' --- pointsToAverage is the number of points to average to find the steady state value ---
    ' --- returnNormalizedWaveform is the variable returned  with the normalized Waveform information ---
    Public Function NormalizeStep(wfm As Waveform, pointsToAverage As Integer, ByRef returnNormalizedWaveform As Waveform) As WaveformErrors
        ' Check if pointsToAverage is appropriate
        If pointsToAverage < 0 Or pointsToAverage > wfm.NumberPoints Then
            ' Negative counts, or counts above the number of points, return InvalidNumPoints.
            Return WaveformErrors.InvalidNumPoints
        End If

        Dim averageTime As Double
        wfm.YAverage(0, pointsToAverage - 1, averageTime)

        ' The value YAverage reports over indices 0..pointsToAverage - 1 is subtracted from every
        ' point; a first sample of 0.02 with pointsToAverage 1 shifts the whole trace down by
        ' 0.02.
        returnNormalizedWaveform = wfm - averageTime

        Return WaveformErrors.NoError
    End Function

    ' Calculates the FFTs associated with the probes and calibration waveforms and calculates and returns the S-Param information  
    ' --- measuredWfm is the measured pulse  ---
    ' --- calWfm is the Simulated FTL Pulse  ---
    ' --- calPoints is the number of points to use in the frequency-domain calculations ---
    ' --- padding is the amount to pad the waveform with (in terms of the minimum frequency point (deltaF) and the maximum frequency (2*numberPoints*calWfm.X.Delta) (aka Shannon's theorm to capture the max frequency) ---
    ' --- sReal is the real part of the S-Parameter ---
    ' --- sImag is the imaginary part of the S-Parameter ---
    ' --- sDeltaF is the delta frequency for the S-Parameter ---
    ' --- sF0 is the start frequency parameter for the S-Parameter ---

    Public Sub Step2SParam(measuredWfm As Waveform, calWfm As Waveform, calPoints As Integer, padding As Integer, ByRef sReal As Double(), ByRef sImag As Double(), ByRef sF0 As Double, ByRef sDeltaF As Double)
        ' Get the data in an array
        Dim calDataOriginal As Double() = calWfm.Y.primaryData
        Dim testDataOriginal As Double() = measuredWfm.Y.primaryData

        Dim calData As Double() = calWfm.Y.primaryData
        Dim testData As Double() = measuredWfm.Y.primaryData

        ' Pad the Waveform with "ending" data (sets the frequency resolution)
        TDTWaveformPad(calDataOriginal, padding, calData)
        TDTWaveformPad(testDataOriginal, padding, testData)

        ' Find frequency spacing
        Dim n As Integer = calData.Length
        ' With n padded samples, the 2n mirrored sequence gives a bin spacing of 1 / (2 n dt):
        ' 10000 samples at 1 ps give 50 MHz, which is returned as both start and step frequency.
        Dim nPRIME As Integer = 2 * n
        Dim MaxTime As Double = n * measuredWfm.X.Delta
        Dim MaxTimePrime As Double = 2 * MaxTime
        Dim MaxFrequencyPrime As Double = 1 / MaxTime
        Dim MaxFrequency As Double = 1 / MaxTimePrime
        Dim calReal As Double() = New Double(n - 1) {}
        Dim testReal As Double() = New Double(n - 1) {}
        Dim vsPRIME As Double() = New Double(nPRIME - 1) {}
        Dim vpPRIME As Double() = New Double(nPRIME - 1) {}
        ' deltaT and deltaTP are per-sample amplitude steps of the line joining each array's end
        ' values, not time steps; subtracting that line zeroes both ends of calReal and testReal,
        ' which here hold the cal and test data.
        Dim deltaT As Double = (calData(n - 1) - calData(0)) / (n - 1)
        Dim deltaTP As Double = (testData(n - 1) - testData(0)) / (n - 1)
        ' sumT and sumP build mirrored second halves (first + last) - x(i), so [0, 0.2, 0.4]
        ' extends to [0, 0.2, 0.4, 0.4, 0.2, 0] and returns to its start without a jump.
        Dim sumT As Double = calData(n - 1) + calData(0)
        Dim sumP As Double = testData(n - 1) + testData(0)
        calData.CopyTo(vsPRIME, 0)
        testData.CopyTo(vpPRIME, 0)
        For i As Integer = 0 To n - 1
            calReal(i) = calData(i) - (calData(0) + i * deltaT)
            testReal(i) = testData(i) - (testData(0) + i * deltaTP)
            vsPRIME(i + n) = sumT - calData(i)
            vpPRIME(i + n) = sumP - testData(i)
        Next i
        Dim VsArray As ILArray(Of Double) = calReal
        Dim VpArray As ILArray(Of Double) = testReal

        Dim VsPRIMEArray As ILArray(Of Double) = vsPRIME
        Dim VpPRIMEArray As ILArray(Of Double) = vpPRIME
        ' Four FFTs: n-point ones of the line-removed cal and test arrays, and 2n-point ones of
        ' the mirrored sequences; each is normalised by its own length in the loops below.
        Dim FFTVs As ILArray(Of complex) = ILMath.fft(VsArray.T)
        Dim FFTVp As ILArray(Of complex) = ILMath.fft(VpArray.T)
        Dim FFTVSPRIME As ILArray(Of complex) = ILMath.fft(VsPRIMEArray.T)
        Dim FFTVPPRIME As ILArray(Of complex) = ILMath.fft(VpPRIMEArray.T)
        Dim tempImagVS As Double() = New Double(n - 1) {}
        Dim tempImagVP As Double() = New Double(n - 1) {}
        Dim imagVS As Double() = New Double(nPRIME - 1) {}
        Dim imagVP As Double() = New Double(nPRIME - 1) {}

        For i As Integer = 0 To n - 1
            calReal(i) = FFTVs.GetValue(i).real / n
            tempImagVS(i) = FFTVs.GetValue(i).imag / n
            testReal(i) = FFTVp.GetValue(i).real / n
            tempImagVP(i) = FFTVp.GetValue(i).imag / n
            ' Bins are interleaved into 2n-length arrays: even indices above 0 take n-point bin i
            ' / 2, while bin 0 and odd indices take 2n-point bin i. vsPRIME and vpPRIME are reused
            ' as real-part storage, and calReal and testReal now hold the n-point real parts of cal
            ' and test.
            If i Mod 2 = 0 AndAlso i > 0 Then
                vsPRIME(i) = calReal(i \ 2)
                imagVS(i) = tempImagVS(i \ 2)
                vpPRIME(i) = testReal(i \ 2)
                imagVP(i) = tempImagVP(i \ 2)
            Else
                vsPRIME(i) = FFTVSPRIME.GetValue(i).real / nPRIME
                imagVS(i) = FFTVSPRIME.GetValue(i).imag / nPRIME
                vpPRIME(i) = FFTVPPRIME.GetValue(i).real / nPRIME
                imagVP(i) = FFTVPPRIME.GetValue(i).imag / nPRIME
            End If
        Next i
        ' The second half follows the same rule; even index i reads n-point bin i / 2, which
        ' ranges from n / 2 to n - 1.
        For i As Integer = n To nPRIME - 1
            If i Mod 2 = 0 Then
                vsPRIME(i) = calReal(i \ 2)
                imagVS(i) = tempImagVS(i \ 2)
                vpPRIME(i) = testReal(i \ 2)
                imagVP(i) = tempImagVP(i \ 2)
            Else
                vsPRIME(i) = FFTVSPRIME.GetValue(i).real / nPRIME
                imagVS(i) = FFTVSPRIME.GetValue(i).imag / nPRIME
                vpPRIME(i) = FFTVPPRIME.GetValue(i).real / nPRIME
                imagVP(i) = FFTVPPRIME.GetValue(i).imag / nPRIME
            End If
        Next i
        ' ComplexDivision overwrites vpPRIME and imagVP with test / cal bin by bin, and only the
        ' first calPoints bins are returned.
        ComplexDivision(vpPRIME, imagVP, vsPRIME, imagVS)
        sReal = vpPRIME.Take(calPoints).ToArray
        sImag = imagVP.Take(calPoints).ToArray
        sDeltaF = MaxFrequency
        sF0 = MaxFrequency
    End Sub

    ''' <summary>
    ''' Divides x by y element by element in place using (a + ib) / (c + id) = ((ac + bd) + i(bc -
    ''' ad)) / (c^2 + d^2), so (1 + 2i) / (1 + i) = 1.5 + 0.5i. If the four lengths differ nothing
    ''' is changed, and a zero divisor yields NaN or infinity.
    ''' </summary>
    Private Sub ComplexDivision(ByRef xReal As Double(), ByRef xImag As Double(), yReal As Double(), yImag As Double())
        If xReal.Length = xImag.Length AndAlso xReal.Length = yReal.Length AndAlso xReal.Length = yImag.Length Then
            Dim xr, xi, yr, yi As Double
            For i As Integer = 0 To xReal.Length - 1
                xr = xReal(i)
                xi = xImag(i)
                yr = yReal(i)
                yi = yImag(i)
                xReal(i) = ((xr * yr) + (xi * yi)) / ((yr ^ 2) + (yi ^ 2))
                xImag(i) = ((xi * yr) - (xr * yi)) / ((yr ^ 2) + (yi ^ 2))
            Next
        End If
    End Sub
End Module
