Imports ILNumerics

''' <summary>
''' Holds one swept trace as evenly spaced x samples, described only by a start value, a step and
''' units in X, plus a real primary y array and an optional secondary y array in Y that is treated
''' as imaginary when the units say so. Lookup, interpolation, slicing and the min/max/average
''' functions report problems through WaveformErrors return codes and hand results back through
''' ByRef arguments. The arithmetic and comparison operators work sample by sample and build new
''' Waveform objects rather than changing their inputs. The magnitude and phase properties turn a
''' real/imaginary trace into a real trace in dB, radians or degrees.
''' </summary>
Public Class Waveform

    ''' <summary>
    ''' The x axis is implicit: sample i sits at X.Start + X.Delta * i, so every index-to-x
    ''' conversion in this class relies on Start and Delta alone.
    ''' </summary>
    Public X As XData
    ''' <summary>
    ''' Primary data is the real part, or the only part for scalar traces; secondary data may be
    ''' Nothing when the trace is not real/imaginary.
    ''' </summary>
    Public Y As YData
    ''' <summary>
    ''' Set only by the two-argument constructor, from the y name; the parameterless constructor
    ''' leaves it unset.
    ''' </summary>
    Private WaveformExceptions As WaveformExceptions

    ''' <summary>
    ''' Builds an empty trace with NaN start and step, so every x computation on it yields NaN until
    ''' X and Y are replaced.
    ''' </summary>
    Public Sub New()
        X = New XData("", Double.NaN, Double.NaN)
        Y = New YData("", "", {})
    End Sub

    ''' <summary>
    ''' Stores the given XData and YData objects as they are passed in, without validating that
    ''' their lengths or steps agree.
    ''' </summary>
    Public Sub New(xData As XData, yData As YData)
        X = xData
        Y = yData
        Me.WaveformExceptions = New WaveformExceptions(Y.name)
    End Sub

    ''' <summary>
    ''' True only when secondary data exists and the units, compared case-insensitively, mark
    ''' primary as real and secondary as imaginary; secondary data with other units, such as the
    ''' dB/phase pair from LogMagPhase, counts as not complex.
    ''' </summary>
    Public ReadOnly Property IsComplex As Boolean
        Get
            If Y.secondaryData Is Nothing Then Return False
            If (Y.primaryUnits.ToUpper.Contains("REAL") AndAlso Y.secondaryUnits.ToUpper.Contains("IMAG")) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property NumberPoints As Integer
        Get
            Return Y.NumberPoints
        End Get
    End Property

    ''' <summary>
    ''' Default property, so wfm(i) reads the primary sample i directly with no range check.
    ''' </summary>
    Default Public ReadOnly Property Item(index As Integer) As Double
        Get
            Return Y.primaryData(index)
        End Get
    End Property

    Public Function XValueAtDiscretePoint(point As Integer, ByRef xValueAtPoint As Double) As WaveformErrors
        ' Valid points run from 0 to NumberPoints - 1; on an empty trace every call returns
        ' OutOfRange and leaves xValueAtPoint unchanged.
        If point < 0 OrElse point >= NumberPoints Then Return WaveformErrors.OutOfRange
        ' Example: Start = 1e6, Delta = 5e5, point 2 gives 1e6 + 5e5 * 2 = 2e6.
        xValueAtPoint = X.Start + X.Delta * point
        Return WaveformErrors.NoError
    End Function

    Public Function yValueAtDiscretePointN(PointN As Integer, ByRef yValueAtPoint As Double) As WaveformErrors
        If PointN < 0 Or PointN >= NumberPoints Then
            Return WaveformErrors.OutOfRange
        Else
            yValueAtPoint = Y.primaryData(PointN)
            Return WaveformErrors.NoError
        End If
    End Function

    ''' <summary>
    ''' Linear interpolation between the two neighbouring samples; x values outside [Start, last
    ''' sample x] return OutOfRange and leave the output untouched.
    ''' </summary>
    Public Function YValueInterpolated(xValue As Double, ByRef yValueAtXValue As Double) As WaveformErrors
        Dim xValueMax As Double
        Dim xValueAtPoint As Integer
        Dim xValueIndex As Double
        ' The x of the last sample is the upper bound; the return code is ignored because the
        ' index is valid whenever the trace has points.
        XValueAtDiscretePoint(NumberPoints - 1, xValueMax)
        If (xValue < X.Start OrElse xValue > xValueMax) Then Return WaveformErrors.OutOfRange

        ' Fractional sample position of xValue, e.g. Start = 0, Delta = 10, xValue = 25 gives 2.5.
        xValueIndex = (xValue - X.Start) / X.Delta

        ' An exact sample position is read directly; this also keeps the last sample from reaching
        ' for a neighbour at index + 1 that does not exist.
        If xValueIndex Mod 1 = 0 Then
            yValueAtXValue = Y.primaryData(xValueIndex)
        Else
            ' The last sample's x can divide to just above the last index; it then interpolates
            ' from the pair before it.
            xValueAtPoint = Math.Min(Math.Floor(xValueIndex), NumberPoints - 2)
            ' With index 2.5 the result is y(2) + (y(3) - y(2)) * 0.5, the midpoint of the two
            ' samples.
            yValueAtXValue = Y.primaryData(xValueAtPoint) + _
                (Y.primaryData(xValueAtPoint + 1) - Y.primaryData(xValueAtPoint)) * (xValueIndex - xValueAtPoint)

        End If
        Return WaveformErrors.NoError
    End Function

#Region "Slice Interval"

    ''' <summary>
    ''' Returns a new trace holding only the samples whose x lies inside [xStart, xStop], with the
    ''' original step and units and a start moved to the first kept sample.
    ''' </summary>
    Public Function Slice(xStart As Double, xStop As Double, ByRef slicedWaveform As Waveform) As WaveformErrors
        Dim xValueMax As Double
        XValueAtDiscretePoint(NumberPoints - 1, xValueMax)

        ' Bounds are checked in this order, so a range both below Start and above the end reports
        ' XMinOutofRange first.
        If xStart < X.Start Then Return WaveformErrors.XMinOutofRange
        If xStop > xValueMax Then Return WaveformErrors.XMaxOutofRange
        If xStart > xStop Then Return WaveformErrors.XMinGreaterXMax

        ' Ceiling on the start and floor on the stop keep only samples inside the range; e.g.
        ' Start = 0, Delta = 10, xStart = 15, xStop = 42 gives indices 2 to 4, three points, with
        ' the new start at 20. If both bounds fall between the same two samples the count is zero
        ' and the slice is empty.
        Dim indexStart = CInt(Math.Ceiling((xStart - X.Start) / X.Delta))
        Dim indexStop = CInt(Math.Floor((xStop - X.Start) / X.Delta))

        Dim slicedXStartStop = X.Start + X.Delta * indexStart
        ' Skip/Take with ToArray produce new arrays, so the slice can be edited without touching
        ' this trace.
        Dim yPrimarySlicedRange = Y.primaryData.Skip(indexStart).Take(indexStop - indexStart + 1).ToArray

        ' Secondary data is cut with the same indices so real and imaginary samples stay paired.
        If Not IsNothing(Y.secondaryData) Then
            Dim ySecondarySlicedRange = Y.secondaryData.Skip(indexStart).Take(indexStop - indexStart + 1).ToArray()
            slicedWaveform = New Waveform(New XData(X.Units, slicedXStartStop, X.Delta),
                                          New YData(Y.name, Y.primaryUnits, yPrimarySlicedRange, Y.secondaryUnits, ySecondarySlicedRange))
        Else
            slicedWaveform = New Waveform(New XData(X.Units, slicedXStartStop, X.Delta),
                                          New YData(Y.name, Y.primaryUnits, yPrimarySlicedRange))
        End If
        Return WaveformErrors.NoError
    End Function

#End Region

#Region "MinMaxAverage"

    Public Function YMin(ByRef yMinValue As Double) As WaveformErrors
        ' Minimum over the whole primary array; LINQ Min throws InvalidOperationException on an
        ' empty array.
        yMinValue = Y.primaryData.Min
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Hands out the primary array itself, not a copy, so writes through it change this trace.
    ''' </summary>
    Public Function YPrimary(ByRef yPrimaryValue As Double()) As WaveformErrors
        yPrimaryValue = Y.primaryData
        Return WaveformErrors.NoError
    End Function

    Public Function YMin(ByRef xValueIndex As Integer, ByRef yMinValue As Double) As WaveformErrors
        yMinValue = Y.primaryData.Min
        ' Array.IndexOf returns the first index holding the minimum, so ties resolve to the lowest
        ' x.
        xValueIndex = Array.IndexOf(Y.primaryData, yMinValue)
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' The range is converted to inclusive sample indices the same way as Slice, then only those
    ''' samples are searched.
    ''' </summary>
    Public Function YMin(xStart As Double, xStop As Double, ByRef yMinInRange As Double) As WaveformErrors
        Dim xValueMax As Double
        XValueAtDiscretePoint(NumberPoints - 1, xValueMax)

        If xStart < X.Start Then Return WaveformErrors.XMinOutofRange
        If xStop > xValueMax Then Return WaveformErrors.XMaxOutofRange
        If xStart > xStop Then Return WaveformErrors.XMinGreaterXMax

        Dim indexStart = CInt(Math.Ceiling((xStart - X.Start) / X.Delta))
        Dim indexStop = CInt(Math.Floor((xStop - X.Start) / X.Delta))

        Dim yPrimarySlicedRange = Y.primaryData.Skip(indexStart).Take(indexStop - indexStart + 1).ToArray
        Dim minValue = yPrimarySlicedRange.Min

        yMinInRange = minValue
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Same range rules as the three-argument overload, with the index also returned.
    ''' </summary>
    Public Function YMin(xStart As Double, xStop As Double, ByRef xValueIndex As Integer, ByRef yMinInRange As Double) As WaveformErrors
        Dim xValueMax As Double
        XValueAtDiscretePoint(NumberPoints - 1, xValueMax)

        If xStart < X.Start Then Return WaveformErrors.XMinOutofRange
        If xStop > xValueMax Then Return WaveformErrors.XMaxOutofRange
        If xStart > xStop Then Return WaveformErrors.XMinGreaterXMax

        Dim indexStart = CInt(Math.Ceiling((xStart - X.Start) / X.Delta))
        Dim indexStop = CInt(Math.Floor((xStop - X.Start) / X.Delta))

        Dim yPrimarySlicedRange = Y.primaryData.Skip(indexStart).Take(indexStop - indexStart + 1).ToArray
        Dim minValue = yPrimarySlicedRange.Min

        xValueIndex = Array.IndexOf(Y.primaryData, minValue, indexStart)
        yMinInRange = minValue
        Return WaveformErrors.NoError
    End Function

#End Region

#Region "MaxMin"

    ''' <summary>
    ''' Maximum over the whole primary array; an empty array makes LINQ Max throw.
    ''' </summary>
    Public Function YMax(ByRef yMaxValue As Double) As WaveformErrors
        yMaxValue = Y.primaryData.Max
        Return WaveformErrors.NoError
    End Function

    Public Function YMax(ByRef xValueIndex As Integer, ByRef yMaxValue As Double) As WaveformErrors
        yMaxValue = Y.primaryData.Max
        ' Ties resolve to the first occurrence, i.e. the lowest x.
        xValueIndex = Array.IndexOf(Y.primaryData, yMaxValue)
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Uses the same inclusive index range as Slice, so only samples strictly inside [xStart,
    ''' xStop] after ceiling/floor are considered.
    ''' </summary>
    Public Function YMax(xStart As Double, xStop As Double, ByRef yMaxInRange As Double) As WaveformErrors
        Dim xValueMax As Double
        XValueAtDiscretePoint(NumberPoints - 1, xValueMax)

        If xStart < X.Start Then Return WaveformErrors.XMinOutofRange
        If xStop > xValueMax Then Return WaveformErrors.XMaxOutofRange
        If xStart > xStop Then Return WaveformErrors.XMinGreaterXMax

        Dim indexStart = CInt(Math.Ceiling((xStart - X.Start) / X.Delta))
        Dim indexStop = CInt(Math.Floor((xStop - X.Start) / X.Delta))

        Dim yPrimarySlicedRange = Y.primaryData.Skip(indexStart).Take(indexStop - indexStart + 1).ToArray
        Dim maxValue = yPrimarySlicedRange.Max

        yMaxInRange = maxValue
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Same range rules as the three-argument YMax overload, with the index also returned.
    ''' </summary>
    Public Function YMax(xStart As Double, xStop As Double, ByRef xValueIndex As Integer, ByRef yMaxInRange As Double) As WaveformErrors
        Dim xValueMax As Double
        XValueAtDiscretePoint(NumberPoints - 1, xValueMax)

        If xStart < X.Start Then Return WaveformErrors.XMinOutofRange
        If xStop > xValueMax Then Return WaveformErrors.XMaxOutofRange
        If xStart > xStop Then Return WaveformErrors.XMinGreaterXMax

        Dim indexStart = CInt(Math.Ceiling((xStart - X.Start) / X.Delta))
        Dim indexStop = CInt(Math.Floor((xStop - X.Start) / X.Delta))

        Dim yPrimarySlicedRange = Y.primaryData.Skip(indexStart).Take(indexStop - indexStart + 1).ToArray
        Dim maxValue = yPrimarySlicedRange.Max

        xValueIndex = Array.IndexOf(Y.primaryData, maxValue, indexStart)
        yMaxInRange = maxValue
        Return WaveformErrors.NoError
    End Function

#End Region

#Region "Average"

    Public Function YAverage(ByRef yAverageValue As Double) As WaveformErrors
        ' Arithmetic mean of all primary samples; with no points the sum 0 is divided by 0 and
        ' gives NaN.
        yAverageValue = Y.primaryData.Sum / NumberPoints
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Averages only the samples that Slice would keep for the same x range; e.g. indices 2 to 4
    ''' divide the sum of three samples by 3.
    ''' </summary>
    Public Function YAverage(xStart As Double, xStop As Double, ByRef yAverageInRange As Double) As WaveformErrors
        Dim xValueMax As Double
        XValueAtDiscretePoint(NumberPoints - 1, xValueMax)

        If xStart < X.Start Then Return WaveformErrors.XMinOutofRange
        If xStop > xValueMax Then Return WaveformErrors.XMaxOutofRange
        If xStart > xStop Then Return WaveformErrors.XMinGreaterXMax

        Dim indexStart = CInt(Math.Ceiling((xStart - X.Start) / X.Delta))
        Dim indexStop = CInt(Math.Floor((xStop - X.Start) / X.Delta))

        Dim yPrimarySlicedRange = Y.primaryData.Skip(indexStart).Take(indexStop - indexStart + 1).ToArray
        Dim averageValue = (yPrimarySlicedRange.Sum) / (indexStop - indexStart + 1)
        yAverageInRange = averageValue
        Return WaveformErrors.NoError
    End Function

    ''' <summary>
    ''' Index-based average with both ends inclusive, e.g. startIndex 1 and stopIndex 3 average
    ''' three samples.
    ''' </summary>
    Public Function YAverage(startIndex As Integer, stopIndex As Integer, ByRef yAverageInRange As Double) As WaveformErrors
        ' Bounds are checked before the order of the indices, so an out-of-range start is reported
        ' even if start > stop.
        If startIndex < 0 Then Return WaveformErrors.IndexMinOutofRange
        If stopIndex > NumberPoints - 1 Then Return WaveformErrors.IndexMaxOutofRange
        If startIndex > stopIndex Then Return WaveformErrors.IndexMinGreaterIndexMax

        Dim yPrimarySlicedRange = Y.primaryData.Skip(startIndex).Take(stopIndex - startIndex + 1).ToArray
        Dim averageValue = yPrimarySlicedRange.Sum / (stopIndex - startIndex + 1)
        yAverageInRange = averageValue
        Return WaveformErrors.NoError
    End Function

#End Region

#Region "Waveform Math"

    ''' <summary>
    ''' Adds two traces sample by sample; the x axes must match exactly in step, start and point
    ''' count or XDataIncompatible is thrown.
    ''' </summary>
    Public Shared Operator +(wfm1 As Waveform, wfm2 As Waveform) As Waveform
        If wfm1.X.Delta <> wfm2.X.Delta OrElse wfm1.NumberPoints <> wfm2.NumberPoints OrElse wfm1.X.Start <> wfm2.X.Start Then
            Throw WaveformExceptions.XDataIncompatible
        End If

        'Returns True if both waveforms contain complex data Im and Re
        Dim index, nbPoints As Integer
        nbPoints = wfm1.NumberPoints
        Dim dataAddedPrimary(nbPoints - 1) As Double
        Dim dataAddedSecondary(nbPoints - 1) As Double
        Dim complexWaveform As Boolean = wfm1.IsComplex And wfm2.IsComplex

        ' Adds the data points together
        For index = 0 To nbPoints - 1
            ' Real parts are added for every sample; imaginary parts are added only when both
            ' traces carry secondary data.
            dataAddedPrimary(index) = wfm1.Y.primaryData(index) + wfm2.Y.primaryData(index)
            If wfm1.Y.secondaryData IsNot Nothing And wfm2.Y.secondaryData IsNot Nothing Then
                dataAddedSecondary(index) = wfm1.Y.secondaryData(index) + wfm2.Y.secondaryData(index)
            End If
        Next
        ' The result takes its x units and y units from wfm1 and names itself "name1+name2"; as
        ' with subtraction, it carries secondary data only when both inputs have it.
        If wfm1.Y.secondaryData Is Nothing Or wfm2.Y.secondaryData Is Nothing Then
            Return New Waveform(New XData(wfm1.X.Units, wfm1.X.Start, wfm1.X.Delta), New YData(wfm1.Y.name + "+" + wfm2.Y.name, wfm1.Y.primaryUnits, dataAddedPrimary))
        End If
        Return New Waveform(New XData(wfm1.X.Units, wfm1.X.Start, wfm1.X.Delta),
                            New YData(wfm1.Y.name + "+" + wfm2.Y.name, wfm1.Y.primaryUnits, dataAddedPrimary, wfm1.Y.secondaryUnits, dataAddedSecondary))
    End Operator

    Public Shared Operator \(wfm As Waveform, scalar As Double) As Waveform
        Dim index, nbPoints As Integer
        nbPoints = wfm.NumberPoints
        Dim dataAddedPrimary(nbPoints - 1) As Double
        Dim dataAddedSecondary(nbPoints - 1) As Double
        Dim complexdata As complex = New complex()

        For index = 0 To nbPoints - 1
            If wfm.Y.secondaryData IsNot Nothing Then
                complexdata = New complex(wfm.Y.primaryData(index), wfm.Y.secondaryData(index))
            Else
                complexdata = New complex(wfm.Y.primaryData(index), 0)
            End If
            complexdata = ILMath.sqrt(complexdata)
            dataAddedPrimary(index) = ILNumerics.ILMath.real(complexdata)
            dataAddedSecondary(index) = ILNumerics.ILMath.imag(complexdata)
        Next

        Return New Waveform(New XData(wfm.X.Units, wfm.X.Start, wfm.X.Delta),
                            New YData(wfm.Y.name, wfm.Y.primaryUnits, dataAddedPrimary, wfm.Y.secondaryUnits, dataAddedSecondary))
    End Operator


    ''' <summary>
    ''' Adds a real scalar, so only the primary (real) part shifts; the imaginary part is copied
    ''' unchanged.
    ''' </summary>
    Public Shared Operator +(wfm As Waveform, scalar As Double) As Waveform
        ' Clone gives a new array, so the input trace keeps its data.
        Dim yPrimaryData = CType(wfm.Y.primaryData.Clone, Double())

        If Not IsNothing(wfm.Y.secondaryData) Then
            Dim ySecondaryData = CType(wfm.Y.secondaryData.Clone, Double())

            For i = 0 To wfm.NumberPoints - 1
                yPrimaryData(i) += scalar
                ' Adding zero keeps each imaginary sample as it was; the copy exists so the result
                ' has its own array.
                ySecondaryData(i) += 0
            Next
            Return New Waveform(wfm.X, New YData(wfm.Y.name & " + " & scalar, wfm.Y.primaryUnits, yPrimaryData, wfm.Y.secondaryUnits, ySecondaryData))
        Else
            For i = 0 To wfm.NumberPoints - 1
                yPrimaryData(i) += scalar
            Next
            Return New Waveform(wfm.X, New YData(wfm.Y.name & " + " & scalar, wfm.Y.primaryUnits, yPrimaryData))
        End If
    End Operator

    ''' <summary>
    ''' Addition with a scalar commutes, so this delegates to the wfm + scalar form.
    ''' </summary>
    Public Shared Operator +(scalar As Double, wfm As Waveform) As Waveform
        Return wfm + scalar
    End Operator

    ''' <summary>
    ''' Subtracts wfm2 from wfm1 sample by sample under the same exact x-axis match rule as
    ''' addition.
    ''' </summary>
    Public Shared Operator -(wfm1 As Waveform, wfm2 As Waveform) As Waveform
        If wfm1.X.Delta <> wfm2.X.Delta OrElse wfm1.NumberPoints <> wfm2.NumberPoints OrElse wfm1.X.Start <> wfm2.X.Start Then
            Throw WaveformExceptions.XDataIncompatible
        End If

        'Returns True if both waveforms contain complex data Im and Re
        Dim index, nbPoints As Integer
        nbPoints = wfm1.NumberPoints
        Dim dataAddedPrimary(nbPoints - 1) As Double
        Dim dataAddedSecondary(nbPoints - 1) As Double
        Dim complexWaveform As Boolean = wfm1.IsComplex And wfm2.IsComplex


        ' Adds the data points together
        For index = 0 To nbPoints - 1
            dataAddedPrimary(index) = wfm1.Y.primaryData(index) - wfm2.Y.primaryData(index)
            If wfm1.Y.secondaryData IsNot Nothing And wfm2.Y.secondaryData IsNot Nothing Then
                dataAddedSecondary(index) = wfm1.Y.secondaryData(index) - wfm2.Y.secondaryData(index)
            End If
        Next

        ' The result carries secondary data only when both inputs have it; otherwise it is a
        ' real-only trace.
        If wfm1.Y.secondaryData IsNot Nothing And wfm2.Y.secondaryData IsNot Nothing Then
            Return New Waveform(New XData(wfm1.X.Units, wfm1.X.Start, wfm1.X.Delta),
                            New YData(wfm1.Y.name + "-" + wfm2.Y.name, wfm1.Y.primaryUnits, dataAddedPrimary, wfm1.Y.secondaryUnits, dataAddedSecondary))
        Else
            Return New Waveform(New XData(wfm1.X.Units, wfm1.X.Start, wfm1.X.Delta),
                            New YData(wfm1.Y.name + "-" + wfm2.Y.name, wfm1.Y.primaryUnits, dataAddedPrimary))
        End If


    End Operator

    ''' <summary>
    ''' Implemented as adding the negated scalar, so only the real part changes.
    ''' </summary>
    Public Shared Operator -(wfm As Waveform, scalar As Double) As Waveform
        Return wfm + -scalar
    End Operator

    ''' <summary>
    ''' Negates the trace and then adds the scalar; e.g. 5 - {1, 2} gives {-1, -2} + 5 = {4, 3}.
    ''' </summary>
    Public Shared Operator -(scalar As Double, wfm As Waveform) As Waveform
        Return scalar + -wfm
    End Operator

    ''' <summary>
    ''' Negation is multiplication by -1, which flips both real and imaginary parts.
    ''' </summary>
    Public Shared Operator -(wfm As Waveform) As Waveform
        Return -1 * wfm
    End Operator

    ''' <summary>
    ''' Concatenates wfm2 after wfm1; only the step has to match, and the result keeps wfm1's start,
    ''' so wfm2's samples take the x positions that follow wfm1's last sample regardless of wfm2's
    ''' own start.
    ''' </summary>
    Public Shared Operator &(wfm1 As Waveform, wfm2 As Waveform) As Waveform
        If wfm1.X.Delta <> wfm2.X.Delta Then
            Throw WaveformExceptions.XDataIncompatible
        End If

        'Returns True if both waveforms contain complex data Im and Re
        Dim nbPointsWfm1, nbPointsWfm2 As Integer
        nbPointsWfm1 = wfm1.NumberPoints
        nbPointsWfm2 = wfm2.NumberPoints
        ' Output length is the sum of both lengths, e.g. 3 + 2 points give indices 0 to 4.
        Dim dataAddedPrimary(nbPointsWfm1 + nbPointsWfm2 - 1) As Double
        Dim dataAddedSecondary(nbPointsWfm1 + nbPointsWfm2 - 1) As Double

        Dim complexWaveform As Boolean = wfm1.IsComplex And wfm2.IsComplex

        ' Adds the data points together
        Array.Copy(wfm1.Y.primaryData, 0, dataAddedPrimary, 0, nbPointsWfm1)
        ' wfm2's samples are placed starting at offset nbPointsWfm1, right after wfm1's samples.
        Array.Copy(wfm2.Y.primaryData, 0, dataAddedPrimary, nbPointsWfm1, nbPointsWfm2)
        If (wfm1.Y.secondaryData IsNot Nothing And wfm2.Y.secondaryData IsNot Nothing) Then
            Array.Copy(wfm1.Y.secondaryData, 0, dataAddedSecondary, 0, nbPointsWfm1)
            Array.Copy(wfm2.Y.secondaryData, 0, dataAddedSecondary, nbPointsWfm1, nbPointsWfm2)
        End If


        ' Secondary data is kept only when both traces have it; otherwise the joined trace is
        ' real-only.
        If wfm1.Y.secondaryData IsNot Nothing And wfm2.Y.secondaryData IsNot Nothing Then
            Return New Waveform(New XData(wfm1.X.Units, wfm1.X.Start, wfm1.X.Delta),
                                new YData(wfm1.Y.name + "&" + wfm2.Y.name, wfm1.Y.primaryUnits, dataAddedPrimary, wfm1.Y.secondaryUnits, dataAddedSecondary))
        Else
            Return New Waveform(New XData(wfm1.X.Units, wfm1.X.Start, wfm1.X.Delta),
                                new YData(wfm1.Y.name + "&" + wfm2.Y.name, wfm1.Y.primaryUnits, dataAddedPrimary))

        End If
    End Operator

    ''' <summary>
    ''' Scales a copy of every sample by the scalar; real and imaginary parts are both multiplied,
    ''' as scaling a complex number by a real requires.
    ''' </summary>
    Public Shared Operator *(scalar As Double, wfm As Waveform) As Waveform
        Dim ypData(wfm.NumberPoints - 1) As Double
        Dim ysData(wfm.NumberPoints - 1) As Double
        Array.Copy(wfm.Y.primaryData, ypData, wfm.NumberPoints)
        For i = 0 To wfm.NumberPoints - 1
            ypData(i) *= scalar
        Next
        ' Secondary data is scaled only if present, otherwise a real-only trace is returned.
        If wfm.Y.secondaryData IsNot Nothing Then
            Array.Copy(wfm.Y.secondaryData, ysData, wfm.NumberPoints)
            For i = 0 To wfm.NumberPoints - 1
                ysData(i) *= scalar
            Next
            Return New Waveform(wfm.X, New YData(wfm.Y.name & " *" & scalar, wfm.Y.primaryUnits, ypData, wfm.Y.secondaryUnits, ysData))
        Else
            Return New Waveform(wfm.X, New YData(wfm.Y.name & " *" & scalar, wfm.Y.primaryUnits, ypData))
        End If
    End Operator

    ''' <summary>
    ''' Multiplies sample by sample using WFM1's point count and x axis; WFM2 is not checked for a
    ''' matching axis.
    ''' </summary>
    Public Shared Operator *(WFM1 As Waveform, WFM2 As Waveform) As Waveform
        Dim DataPrimary(WFM1.NumberPoints - 1) As Double
        Dim DataSecondary(WFM1.NumberPoints - 1) As Double

        If WFM1.Y.secondaryData IsNot Nothing And WFM2.Y.secondaryData IsNot Nothing Then
            For i = 0 To WFM1.NumberPoints - 1
                ' Complex product (a + jb)(c + jd) = (ac - bd) + j(ad + bc); e.g. (1 + 2j)(3 + 4j)
                ' gives -5 + 10j.
                DataPrimary(i) = WFM1.Y.primaryData(i) * WFM2.Y.primaryData(i) - WFM1.Y.secondaryData(i) * WFM2.Y.secondaryData(i)
                DataSecondary(i) = WFM1.Y.primaryData(i) * WFM2.Y.secondaryData(i) + WFM1.Y.secondaryData(i) * WFM2.Y.primaryData(i)
            Next
            Return New Waveform(WFM1.X, New YData(WFM1.Y.name & " * " & WFM2.Y.name, WFM1.Y.primaryUnits, DataPrimary, WFM1.Y.secondaryUnits, DataSecondary))
        Else
            For i = 0 To WFM1.NumberPoints - 1
                DataPrimary(i) = WFM1.Y.primaryData(i) * WFM2.Y.primaryData(i)
            Next
            Return New Waveform(WFM1.X, New YData(WFM1.Y.name & " * " & WFM2.Y.name, WFM1.Y.primaryUnits, DataPrimary))
        End If
    End Operator

    ''' <summary>
    ''' Divides WFM1 by WFM2 sample by sample over WFM1's point count, complex when both have
    ''' secondary data and real otherwise.
    ''' </summary>
    Public Shared Operator /(WFM1 As Waveform, WFM2 As Waveform) As Waveform
        Dim DataPrimary(WFM1.NumberPoints - 1) As Double
        Dim DataSecondary(WFM1.NumberPoints - 1) As Double

        If WFM1.Y.secondaryData IsNot Nothing And WFM2.Y.secondaryData IsNot Nothing Then
            Dim lengthSquared As Double
            For i = 0 To WFM1.NumberPoints - 1
                ' |c + jd|^2 = c^2 + d^2 is the divisor from multiplying numerator and denominator
                ' by the conjugate.
                lengthSquared = WFM2.Y.primaryData(i) ^ 2 + WFM2.Y.secondaryData(i) ^ 2
                ' (a + jb)/(c + jd) = ((ac + bd) + j(bc - ad))/(c^2 + d^2); e.g. (1 + 2j)/(1 + 1j)
                ' gives 1.5 + 0.5j.
                DataPrimary(i) = (WFM1.Y.primaryData(i) * WFM2.Y.primaryData(i) +
                                  WFM1.Y.secondaryData(i) * WFM2.Y.secondaryData(i)) / lengthSquared
                DataSecondary(i) = (-WFM1.Y.primaryData(i) * WFM2.Y.secondaryData(i) +
                                    WFM1.Y.secondaryData(i) * WFM2.Y.primaryData(i)) / lengthSquared
            Next

            Return New Waveform(WFM1.X, New YData(WFM1.Y.name & " * " & WFM2.Y.name, WFM1.Y.primaryUnits, DataPrimary, WFM1.Y.secondaryUnits, DataSecondary))
        Else
            For i = 0 To WFM1.NumberPoints - 1
                DataPrimary(i) = WFM1.Y.primaryData(i) / WFM2.Y.primaryData(i)
            Next
            Return New Waveform(WFM1.X, New YData(WFM1.Y.name & " * " & WFM2.Y.name, WFM1.Y.primaryUnits, DataPrimary))

        End If
    End Operator

    ''' <summary>
    ''' Divides a real number by each sample, using the conjugate for complex traces.
    ''' </summary>
    Public Shared Operator /(n As Double, WFM As Waveform) As Waveform
        Dim DataPrimary(WFM.NumberPoints - 1) As Double
        Dim DataSecondary(WFM.NumberPoints - 1) As Double

        If WFM.Y.secondaryData IsNot Nothing Then
            Dim lengthSquared As Double
            For i = 0 To WFM.NumberPoints - 1
                ' Holds n / |z|^2, so n/(c + jd) = (n/|z|^2)(c - jd); e.g. n = 2 and z = 1 + 1j
                ' give 1 - 1j.
                lengthSquared = n / (WFM.Y.primaryData(i) ^ 2 + WFM.Y.secondaryData(i) ^ 2)
                DataPrimary(i) = lengthSquared * WFM.Y.primaryData(i)
                DataSecondary(i) = -lengthSquared * WFM.Y.secondaryData(i)
            Next

            Return New Waveform(WFM.X, New YData(CType(n, String) & "/ " & WFM.Y.name, WFM.Y.primaryUnits, DataPrimary, WFM.Y.secondaryUnits, DataSecondary))
        Else
            For i = 0 To WFM.NumberPoints - 1
                DataPrimary(i) = n / WFM.Y.primaryData(i)
            Next
            Return New Waveform(WFM.X, New YData(CType(n, String) & "/ " & WFM.Y.name, WFM.Y.primaryUnits, DataPrimary))
        End If
    End Operator

    ''' <summary>
    ''' Multiplication by a scalar commutes, so this delegates to scalar * wfm.
    ''' </summary>
    Public Shared Operator *(wfm As Waveform, scalar As Double) As Waveform
        Return scalar * wfm
    End Operator

    ''' <summary>
    ''' Division by a scalar is multiplication by its reciprocal, e.g. wfm / 4 scales every sample
    ''' by 0.25.
    ''' </summary>
    Public Shared Operator /(wfm As Waveform, scalar As Double) As Waveform
        Return 1 / scalar * wfm
    End Operator

#End Region

#Region "Exponential Power Function"
    ''' <summary>
    ''' Raises the scalar to each real sample, e.g. 10 ^ {1, 2} gives {10, 100}; traces counted as
    ''' complex throw NotImplementedException.
    ''' </summary>
    Public Shared Operator ^(scalar As Double, wfm As Waveform) As Waveform
        If wfm.IsComplex Then Throw New NotImplementedException

        Dim scalarPowerSum As New List(Of Double)

        For Each yy As Double In wfm.Y.primaryData
            scalarPowerSum.Add(scalar ^ yy)
        Next

        ' The units string records the operation as "scalar^units"; the result has no secondary
        ' data.
        Return New Waveform(wfm.X, New YData(wfm.Y.name, $"{scalar}^{wfm.Y.primaryUnits}", scalarPowerSum.ToArray()))

    End Operator

    ''' <summary>
    ''' With secondary data only the power 0.5 is supported; any other power throws
    ''' NotImplementedException.
    ''' </summary>
    Public Shared Operator ^(wfm As Waveform, scalar As Double) As Waveform

        If wfm.Y.secondaryData IsNot Nothing Then
            If scalar = 0.5 Then
                Dim sqrt_Real(wfm.NumberPoints - 1) As Double
                Dim sqrt_Imag(wfm.NumberPoints - 1) As Double
                For i = 0 To wfm.NumberPoints - 1
                    ' Principal complex square root: real = sqrt((a + |z|)/2), imag = b / (2 *
                    ' real); e.g. 3 + 4j gives |z| = 5, real 2 and imag 1, and (2 + j)^2 = 3 + 4j.
                    ' A real part of 0 leaves b = 0 and a <= 0, whose root is sqrt(-a) j.
                    sqrt_Real(i) = Math.Sqrt(0.5 * wfm.Y.primaryData(i) + 0.5 * Math.Sqrt(wfm.Y.primaryData(i) ^ 2 + wfm.Y.secondaryData(i) ^ 2))
                    sqrt_Imag(i) = If(sqrt_Real(i) = 0, Math.Sqrt(-wfm.Y.primaryData(i)), wfm.Y.secondaryData(i) / (2 * sqrt_Real(i)))
                Next
                Return New Waveform(wfm.X, New YData("Sqrt_" & wfm.Y.name, wfm.Y.primaryUnits, sqrt_Real, wfm.Y.secondaryUnits, sqrt_Imag))
            Else
                Throw New NotImplementedException
            End If
        Else
            Dim scalarPowerSum As New List(Of Double)

            For Each yy As Double In wfm.Y.primaryData
                ' Real-only traces raise each sample to the power with VB's ^ on Double.
                scalarPowerSum.Add(yy ^ scalar)
            Next

            Return New Waveform(wfm.X, New YData(wfm.Y.name, $"{wfm.Y.primaryUnits}^{scalar}", scalarPowerSum.ToArray()))
        End If

    End Operator

#End Region

#Region "Comparison"

    ''' <summary>
    ''' True only when every overlapping sample of wfm1 is strictly below wfm2; traces whose x
    ''' units, step or start differ return False, so both a &lt; b and a &gt;= b can be False for
    ''' the same pair.
    ''' </summary>
    Public Shared Operator <(wfm1 As Waveform, wfm2 As Waveform) As Boolean
        If Not wfm1.X.Units = wfm2.X.Units Or
            wfm1.X.Delta <> wfm2.X.Delta Or
            wfm1.X.Start <> wfm2.X.Start Then
            Return False
        End If
        Dim NumPoints As Integer = wfm1.NumberPoints
        ' Imaginary parts are compared only when both traces count as complex; otherwise only real
        ' parts decide.
        Dim CompareComplexSignal As Boolean = wfm1.IsComplex AndAlso wfm2.IsComplex
        ' Only the shorter trace's point count is compared, so extra samples in the longer trace
        ' are ignored.
        If wfm1.NumberPoints > wfm2.NumberPoints Then NumPoints = wfm2.NumberPoints

        For i = 0 To NumPoints - 1
            If wfm1.Y.primaryData(i) >= wfm2.Y.primaryData(i) Then Return False
            If CompareComplexSignal Then
                If wfm1.Y.secondaryData(i) >= wfm2.Y.secondaryData(i) Then Return False
            End If
        Next

        Return True

    End Operator
    ''' <summary>
    ''' Compares against the smallest primary sample, so it is true only when the scalar lies below
    ''' every sample; e.g. with {1, 3}, 0 &lt; wfm is True and 2 &lt; wfm is False.
    ''' </summary>
    Public Shared Operator <(scalar As Double, wfm As Waveform) As Boolean
        Return scalar < wfm.Y.primaryData.Min
    End Operator
    ''' <summary>
    ''' True only when every primary sample is below the scalar, tested through the maximum.
    ''' </summary>
    Public Shared Operator <(wfm As Waveform, scalar As Double) As Boolean
        Return wfm.Y.primaryData.Max < scalar
    End Operator

    ''' <summary>
    ''' Mirror of the &lt; operator: every overlapping sample must be strictly greater, with the
    ''' same x-axis and length rules.
    ''' </summary>
    Public Shared Operator >(wfm1 As Waveform, wfm2 As Waveform) As Boolean
        If Not wfm1.X.Units = wfm2.X.Units Or
            wfm1.X.Delta <> wfm2.X.Delta Or
            wfm1.X.Start <> wfm2.X.Start Then
            Return False
        End If
        Dim NumPoints As Integer = wfm1.NumberPoints
        Dim CompareComplexSignal As Boolean = wfm1.IsComplex And wfm2.IsComplex
        If wfm1.NumberPoints > wfm2.NumberPoints Then NumPoints = wfm2.NumberPoints

        For i = 0 To NumPoints - 1
            If wfm1.Y.primaryData(i) <= wfm2.Y.primaryData(i) Then Return False
            If CompareComplexSignal Then
                If wfm1.Y.secondaryData(i) <= wfm2.Y.secondaryData(i) Then Return False
            End If
        Next

        Return True
    End Operator
    ''' <summary>
    ''' True only when the scalar exceeds every primary sample.
    ''' </summary>
    Public Shared Operator >(scalar As Double, wfm As Waveform) As Boolean
        Return scalar > wfm.Y.primaryData.Max
    End Operator
    ''' <summary>
    ''' True only when every primary sample exceeds the scalar.
    ''' </summary>
    Public Shared Operator >(wfm As Waveform, scalar As Double) As Boolean
        Return wfm.Y.primaryData.Min > scalar
    End Operator

    ''' <summary>
    ''' Every overlapping sample of wfm1 must be at most wfm2's, under the same axis and length
    ''' rules as &lt;.
    ''' </summary>
    Public Shared Operator <=(wfm1 As Waveform, wfm2 As Waveform) As Boolean
        If Not wfm1.X.Units = wfm2.X.Units Or
            wfm1.X.Delta <> wfm2.X.Delta Or
            wfm1.X.Start <> wfm2.X.Start Then
            Return False
        End If
        Dim NumPoints As Integer = wfm1.NumberPoints
        Dim CompareComplexSignal As Boolean = wfm1.IsComplex And wfm2.IsComplex
        If wfm1.NumberPoints > wfm2.NumberPoints Then NumPoints = wfm2.NumberPoints

        For i = 0 To NumPoints - 1
            If wfm1.Y.primaryData(i) > wfm2.Y.primaryData(i) Then Return False
            If CompareComplexSignal Then
                If wfm1.Y.secondaryData(i) > wfm2.Y.secondaryData(i) Then Return False
            End If
        Next

        Return True
    End Operator
    ''' <summary>
    ''' Scalar comparisons use only primary (real) data, never the secondary array.
    ''' </summary>
    Public Shared Operator <=(scalar As Double, wfm As Waveform) As Boolean
        Return scalar <= wfm.Y.primaryData.Min
    End Operator
    Public Shared Operator <=(wfm As Waveform, scalar As Double) As Boolean
        Return wfm.Y.primaryData.Max <= scalar
    End Operator

    ''' <summary>
    ''' Every overlapping sample of wfm1 must be at least wfm2's, under the same axis and length
    ''' rules as &lt;.
    ''' </summary>
    Public Shared Operator >=(wfm1 As Waveform, wfm2 As Waveform) As Boolean
        If Not wfm1.X.Units = wfm2.X.Units Or
            wfm1.X.Delta <> wfm2.X.Delta Or
            wfm1.X.Start <> wfm2.X.Start Then
            Return False
        End If
        Dim NumPoints As Integer = wfm1.NumberPoints
        Dim CompareComplexSignal As Boolean = wfm1.IsComplex And wfm2.IsComplex
        If wfm1.NumberPoints > wfm2.NumberPoints Then NumPoints = wfm2.NumberPoints

        For i = 0 To NumPoints - 1
            If wfm1.Y.primaryData(i) < wfm2.Y.primaryData(i) Then Return False
            If CompareComplexSignal Then
                If wfm1.Y.secondaryData(i) < wfm2.Y.secondaryData(i) Then Return False
            End If
        Next

        Return True
    End Operator
    Public Shared Operator >=(scalar As Double, wfm As Waveform) As Boolean
        Return scalar >= wfm.Y.primaryData.Max
    End Operator
    Public Shared Operator >=(wfm As Waveform, scalar As Double) As Boolean
        Return wfm.Y.primaryData.Min >= scalar
    End Operator

    ''' <summary>
    ''' Exact equality: x axis, y name, both unit strings and point counts must match before any
    ''' sample is compared.
    ''' </summary>
    Public Shared Operator =(wfm1 As Waveform, wfm2 As Waveform) As Boolean
        If Not wfm1.X.Units = wfm2.X.Units OrElse wfm1.X.Delta <> wfm2.X.Delta OrElse wfm1.X.Start <> wfm2.X.Start Then Return False
        If wfm1.Y.name <> wfm2.Y.name OrElse wfm1.Y.primaryUnits <> wfm2.Y.primaryUnits OrElse wfm1.Y.secondaryUnits <> wfm2.Y.secondaryUnits OrElse wfm1.Y.NumberPoints <> wfm2.Y.NumberPoints Then Return False

        If wfm1.Y.primaryData.Length <> wfm2.Y.primaryData.Length Then Return False
        For i = 0 To wfm1.Y.primaryData.Length - 1
            ' Samples are compared with exact floating-point equality, with no tolerance.
            If wfm1.Y.primaryData(i) <> wfm2.Y.primaryData(i) Then Return False
        Next

        ' Two traces without secondary data are equal at this point; if only one has it they
        ' differ.
        If IsNothing(wfm1.Y.secondaryData) AndAlso IsNothing(wfm2.Y.secondaryData) Then
            Return True
        ElseIf IsNothing(wfm1.Y.secondaryData) OrElse IsNothing(wfm2.Y.secondaryData) Then
            Return False
        End If
        For i = 0 To wfm1.Y.secondaryData.Length - 1
            If wfm1.Y.secondaryData(i) <> wfm2.Y.secondaryData(i) Then Return False
        Next

        Return True

    End Operator
    ''' <summary>
    ''' Defined as the negation of =, so it follows the same exact-match rules.
    ''' </summary>
    Public Shared Operator <>(wfm1 As Waveform, wfm2 As Waveform) As Boolean
        Return Not wfm1 = wfm2
    End Operator


#End Region

    ''' <summary>
    ''' Returns 20*log10(|z|) per sample in dB; a non-complex trace is returned as this same
    ''' instance, unconverted.
    ''' </summary>
    Public ReadOnly Property Magnitude As Waveform
        Get
            If Not IsComplex Then Return (Me)

            Dim YPoints(NumberPoints - 1) As Double
            For i = 0 To YPoints.Length - 1
                ' Math.Log with base 10 gives log10; e.g. |z| = 0.1 gives -20 dB, and |z| = 0
                ' gives negative infinity.
                YPoints(i) = 20 * Math.Log(Math.Sqrt(Y.primaryData(i) ^ 2 + Y.secondaryData(i) ^ 2), 10)
            Next
            Return New Waveform(New XData(X.Units, X.Start, X.Delta), New YData(Y.name, "dB", YPoints))

        End Get
    End Property
    ''' <summary>
    ''' Phase per sample in radians; only complex traces are accepted, others throw NotComplex.
    ''' </summary>
    Public ReadOnly Property Phase As Waveform
        Get
            If Not IsComplex Then
                Throw WaveformExceptions.NotComplex
            End If

            Dim YPoints(NumberPoints - 1) As Double
            For i = 0 To NumberPoints - 1
                ' Atan2(imag, real) keeps the quadrant and returns values in [-pi, pi]; e.g. 0 +
                ' 1j gives pi/2.
                YPoints(i) = Math.Atan2(Y.secondaryData(i), Y.primaryData(i))
            Next
            Return New Waveform(New XData(X.Units, X.Start, X.Delta), New YData(Y.name & "*PHASE", "Rad", YPoints))
        End Get
    End Property

    Public ReadOnly Property PhaseDeg As Waveform
        Get
            If Not IsComplex Then
                Throw WaveformExceptions.NotComplex
            End If

            Dim YPoints(NumberPoints - 1) As Double
            For i = 0 To NumberPoints - 1
                ' Same angle converted to degrees, in [-180, 180]; e.g. -1 + 0j gives 180.
                YPoints(i) = 180 / Math.PI * Math.Atan2(Y.secondaryData(i), Y.primaryData(i))
            Next
            Return New Waveform(New XData(X.Units, X.Start, X.Delta), New YData(Y.name & "*PHASE", "Deg", YPoints))
        End Get
    End Property

    ''' <summary>
    ''' Phase in degrees with jumps of more than 180 degrees between neighbours folded out, so the
    ''' curve runs continuously past +/-180.
    ''' </summary>
    Public ReadOnly Property UnwrappedPhase As Waveform
        Get
            If Not IsComplex Then
                Throw WaveformExceptions.NotComplex
            End If

            Dim YPoints(NumberPoints - 1) As Double
            For i = 0 To NumberPoints - 1
                YPoints(i) = 180 / Math.PI * Math.Atan2(Y.secondaryData(i), Y.primaryData(i))
            Next

            Dim YPointsC(NumberPoints - 1) As Double
            Dim count As Integer = 0
            Dim diff As Double
            ' The first sample anchors the unwrapped curve, so at least one point is required
            ' here.
            YPointsC(0) = YPoints(0)
            For i = 1 To NumberPoints - 1
                diff = YPoints(i) - YPoints(i - 1)
                ' A step over 180 or under -180 is treated as a wrap and corrected by 360; e.g.
                ' 170 followed by -170 gives diff -340, corrected to +20, so the unwrapped value
                ' is 190.
                If diff > 180 Then
                    YPointsC(i) = YPointsC(i - 1) + diff - 360
                ElseIf diff < -180 Then
                    YPointsC(i) = YPointsC(i - 1) + diff + 360
                Else
                    YPointsC(i) = YPointsC(i - 1) + diff
                End If
            Next
            Return New Waveform(New XData(X.Units, X.Start, X.Delta), New YData(Y.name & "*UPHASE", "Deg", YPointsC))
        End Get
    End Property

    ''' <summary>
    ''' Packs dB magnitude into primary data and phase into secondary data, in radians by default or
    ''' degrees when radian is False.
    ''' </summary>
    Public ReadOnly Property LogMagPhase(Optional radian As Boolean = True) As Waveform
        Get
            If Not IsComplex Then
                Throw WaveformExceptions.NotComplex
            End If

            Dim Phase_Waveform As Waveform
            If radian Then
                Phase_Waveform = Phase
            Else
                Phase_Waveform = PhaseDeg
            End If

            Dim YPoints(NumberPoints - 1) As Double
            For i = 0 To NumberPoints - 1
                ' Same 20*log10(|z|) as Magnitude, computed directly because Magnitude would
                ' return a separate trace.
                YPoints(i) = 20 * Math.Log10(Math.Sqrt(Y.primaryData(i) ^ 2 + Y.secondaryData(i) ^ 2))
            Next
            ' Secondary units come from the phase trace ("Rad" or "Deg"), so the result is not
            ' counted as complex by IsComplex.
            Return New Waveform(X, New YData(Y.name & " LogMag_Phase", "dB", YPoints,
                                             Phase_Waveform.Y.primaryUnits, Phase_Waveform.Y.primaryData))
        End Get
    End Property

End Class
