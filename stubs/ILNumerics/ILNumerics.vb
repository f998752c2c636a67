' Stand-in for the ILNumerics library, which no package registry here serves. It holds only the
' members that src/ calls, written from those callers; the FFT and the pseudo-inverse are handed
' to MathNet.Numerics.
Imports System.Collections
Imports System.Collections.Generic
Imports MathNet.Numerics.IntegralTransforms
Imports MathNet.Numerics.LinearAlgebra
Imports NComplex = System.Numerics.Complex

Namespace ILNumerics

    ''' <summary>
    ''' A complex number with public real and imaginary parts.
    ''' </summary>
    Public Structure complex
        Public real As Double
        Public imag As Double

        Public Sub New(re As Double, im As Double)
            real = re
            imag = im
        End Sub

        Public Shared Operator *(a As complex, b As complex) As complex
            Return New complex(a.real * b.real - a.imag * b.imag, a.real * b.imag + a.imag * b.real)
        End Operator

        ''' <summary>
        ''' Scales every element of the array.
        ''' </summary>
        Public Shared Operator *(a As complex, b As ILArray(Of complex)) As ILArray(Of complex)
            Return b.Map(Function(x) a * x)
        End Operator
    End Structure

    ''' <summary>
    ''' A matrix of Double or complex values, stored column by column. A plain array widens to a
    ''' column and a single value to a 1x1 array. Writing past the end grows the array with zero
    ''' cells.
    ''' </summary>
    Public Class ILArray(Of TValue)
        Implements IEnumerable(Of TValue)

        Friend data As TValue()
        Friend rows As Integer
        Friend cols As Integer

        Friend Sub New(values As TValue(), rowCount As Integer, columnCount As Integer)
            data = values
            rows = rowCount
            cols = columnCount
        End Sub

        Public Shared Widening Operator CType(values As TValue()) As ILArray(Of TValue)
            Return New ILArray(Of TValue)(CType(values.Clone(), TValue()), values.Length, 1)
        End Operator

        Public Shared Widening Operator CType(value As TValue) As ILArray(Of TValue)
            Return New ILArray(Of TValue)({value}, 1, 1)
        End Operator

        Public ReadOnly Property Length As Integer
            Get
                Return data.Length
            End Get
        End Property

        ''' <summary>
        ''' The transpose.
        ''' </summary>
        Public ReadOnly Property T As ILArray(Of TValue)
            Get
                Dim result(data.Length - 1) As TValue
                For r As Integer = 0 To rows - 1
                    For c As Integer = 0 To cols - 1
                        result(c + r * cols) = data(r + c * rows)
                    Next
                Next
                Return New ILArray(Of TValue)(result, cols, rows)
            End Get
        End Property

        Public Function GetValue(row As Integer, column As Integer) As TValue
            Return data(row + column * rows)
        End Function

        ''' <summary>
        ''' Column-major linear index.
        ''' </summary>
        Public Function GetValue(index As Integer) As TValue
            Return data(index)
        End Function

        Public Sub SetValue(value As TValue, row As Integer, column As Integer)
            Resize(Math.Max(rows, row + 1), Math.Max(cols, column + 1))
            data(row + column * rows) = value
        End Sub

        Public Sub SetValue(value As TValue, index As Integer)
            If index >= data.Length Then
                If rows = 1 AndAlso cols > 1 Then Resize(1, index + 1) Else Resize(index + 1, cols)
            End If
            data(index) = value
        End Sub

        Public Sub SetValue(value As TValue, indices As Integer())
            SetValue(value, indices(0), indices(1))
        End Sub

        Public Function ToArray() As TValue()
            Return CType(data.Clone(), TValue())
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TValue) Implements IEnumerable(Of TValue).GetEnumerator
            Return DirectCast(data, IEnumerable(Of TValue)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return data.GetEnumerator()
        End Function

        Private Sub Resize(newRows As Integer, newCols As Integer)
            If newRows = rows AndAlso newCols = cols Then Return
            Dim grown(newRows * newCols - 1) As TValue
            For c As Integer = 0 To cols - 1
                For r As Integer = 0 To rows - 1
                    grown(r + c * newRows) = data(r + c * rows)
                Next
            Next
            data = grown
            rows = newRows
            cols = newCols
        End Sub

        Friend Function Map(f As Func(Of TValue, TValue)) As ILArray(Of TValue)
            Return New ILArray(Of TValue)(Array.ConvertAll(data, Function(x) f(x)), rows, cols)
        End Function

        Friend Shared Function ToComplex(x As TValue) As complex
            Dim boxed As Object = x
            If TypeOf boxed Is Double Then Return New complex(DirectCast(boxed, Double), 0)
            Return DirectCast(boxed, complex)
        End Function

        Friend Shared Function FromComplex(c As complex) As TValue
            If GetType(TValue) Is GetType(Double) Then Return DirectCast(CObj(c.real), TValue)
            Return DirectCast(CObj(c), TValue)
        End Function

        ''' <summary>
        ''' x + factor * y, in the element type.
        ''' </summary>
        Private Shared Function AddScaled(x As TValue, factor As Double, y As TValue) As TValue
            Dim a As complex = ToComplex(x)
            Dim b As complex = ToComplex(y)
            Return FromComplex(New complex(a.real + factor * b.real, a.imag + factor * b.imag))
        End Function

        Private Shared Function Zip(a As ILArray(Of TValue), factor As Double, b As ILArray(Of TValue)) As ILArray(Of TValue)
            ' Only the element counts are compared. A 1x1 array combined with a larger one
            ' therefore throws here, whereas ILNumerics broadcasts a scalar. Arrays with equal
            ' counts but different shapes are combined cell by cell and take a's shape, where
            ' ILNumerics would reject the mismatch.
            If a.Length <> b.Length Then Throw New ArgumentException("The arrays differ in size.")
            Dim result(a.Length - 1) As TValue
            For i As Integer = 0 To result.Length - 1
                result(i) = AddScaled(a.data(i), factor, b.data(i))
            Next
            Return New ILArray(Of TValue)(result, a.rows, a.cols)
        End Function

        Public Shared Operator +(a As ILArray(Of TValue), b As ILArray(Of TValue)) As ILArray(Of TValue)
            Return Zip(a, 1, b)
        End Operator

        Public Shared Operator -(a As ILArray(Of TValue), b As ILArray(Of TValue)) As ILArray(Of TValue)
            Return Zip(a, -1, b)
        End Operator

        Public Shared Operator -(scalar As Double, a As ILArray(Of TValue)) As ILArray(Of TValue)
            Dim s As TValue = FromComplex(New complex(scalar, 0))
            Return a.Map(Function(x) AddScaled(s, -1, x))
        End Operator

        Public Shared Operator *(a As ILArray(Of TValue), scalar As Double) As ILArray(Of TValue)
            Return a.Map(Function(x) AddScaled(Nothing, scalar, x))
        End Operator

        Public Shared Operator *(scalar As Double, a As ILArray(Of TValue)) As ILArray(Of TValue)
            Return a * scalar
        End Operator
    End Class

    ''' <summary>
    ''' An input argument made from an ILArray.
    ''' </summary>
    Public Class ILInArray(Of TValue)
        Friend ReadOnly Value As ILArray(Of TValue)

        Private Sub New(a As ILArray(Of TValue))
            Value = a
        End Sub

        Public Shared Widening Operator CType(a As ILArray(Of TValue)) As ILInArray(Of TValue)
            Return New ILInArray(Of TValue)(a)
        End Operator
    End Class

    ''' <summary>
    ''' The mathematical functions the callers use.
    ''' </summary>
    Public NotInheritable Class ILMath
        Public Const pi As Double = Math.PI

        Private Sub New()
        End Sub

        Public Shared Function log10(x As Double) As Double
            Return Math.Log10(x)
        End Function

        Public Shared Function sqrt(x As Double) As Double
            Return Math.Sqrt(x)
        End Function

        ''' <summary>
        ''' The principal square root.
        ''' </summary>
        Public Shared Function sqrt(x As complex) As complex
            Dim root As NComplex = NComplex.Sqrt(New NComplex(x.real, x.imag))
            Return New complex(root.Real, root.Imaginary)
        End Function

        Public Shared Function real(x As complex) As Double
            Return x.real
        End Function

        Public Shared Function imag(x As complex) As Double
            Return x.imag
        End Function

        ''' <summary>
        ''' Element by element Atan2(y, x), in radians.
        ''' </summary>
        Public Shared Function atan2(y As ILArray(Of Double), x As ILArray(Of Double)) As ILArray(Of Double)
            Dim result(y.Length - 1) As Double
            For i As Integer = 0 To result.Length - 1
                result(i) = Math.Atan2(y.data(i), x.data(i))
            Next
            Return New ILArray(Of Double)(result, y.rows, y.cols)
        End Function

        ''' <summary>
        ''' A row of n evenly spaced points from start to finish, both ends included.
        ''' </summary>
        Public Shared Function linspace(start As Double, finish As Double, n As Integer) As ILArray(Of Double)
            Dim result(Math.Max(n, 0) - 1) As Double
            For i As Integer = 0 To result.Length - 1
                result(i) = If(n = 1, finish, start + (finish - start) * i / (n - 1))
            Next
            Return New ILArray(Of Double)(result, 1, result.Length)
        End Function

        ''' <summary>
        ''' Stacks b under a; both have the same number of columns, or one is empty.
        ''' </summary>
        Public Shared Function vertcat(Of TValue)(a As ILArray(Of TValue), b As ILArray(Of TValue)) As ILArray(Of TValue)
            If a.Length = 0 Then Return New ILArray(Of TValue)(b.ToArray(), b.rows, b.cols)
            If b.Length = 0 Then Return New ILArray(Of TValue)(a.ToArray(), a.rows, a.cols)
            If a.cols <> b.cols Then Throw New ArgumentException("The arrays differ in their number of columns.")
            Dim rows As Integer = a.rows + b.rows
            Dim result(rows * a.cols - 1) As TValue
            For c As Integer = 0 To a.cols - 1
                Array.Copy(a.data, c * a.rows, result, c * rows, a.rows)
                Array.Copy(b.data, c * b.rows, result, c * rows + a.rows, b.rows)
            Next
            Return New ILArray(Of TValue)(result, rows, a.cols)
        End Function

        Public Shared Function eye(n As Integer, m As Integer) As ILArray(Of Double)
            Dim result(n * m - 1) As Double
            For i As Integer = 0 To Math.Min(n, m) - 1
                result(i + i * n) = 1
            Next
            Return New ILArray(Of Double)(result, n, m)
        End Function

        Public Shared Function tocomplex(a As ILArray(Of Double)) As ILArray(Of complex)
            Return New ILArray(Of complex)(Array.ConvertAll(a.data, Function(x) New complex(x, 0)), a.rows, a.cols)
        End Function

        ''' <summary>
        ''' The matrix product a * b.
        ''' </summary>
        Public Shared Function multiply(a As ILArray(Of complex), b As ILArray(Of complex)) As ILArray(Of complex)
            Return FromMatrix(ToMatrix(a) * ToMatrix(b))
        End Function

        ''' <summary>
        ''' The Moore-Penrose pseudo-inverse.
        ''' </summary>
        Public Shared Function pinv(a As ILInArray(Of complex)) As ILArray(Of complex)
            Return FromMatrix(ToMatrix(a.Value).PseudoInverse())
        End Function

        ''' <summary>
        ''' The unscaled forward discrete Fourier transform of a vector, in the vector's shape.
        ''' </summary>
        Public Shared Function fft(a As ILArray(Of Double)) As ILArray(Of complex)
            ' A matrix is transformed here as one flat column-major sequence of all its cells.
            ' ILNumerics instead transforms a matrix along its first non-singleton dimension, one
            ' column at a time.
            Dim samples As NComplex() = Array.ConvertAll(a.data, Function(x) New NComplex(x, 0))
            Fourier.Forward(samples, FourierOptions.Matlab)
            Return New ILArray(Of complex)(Array.ConvertAll(samples, Function(x) New complex(x.Real, x.Imaginary)), a.rows, a.cols)
        End Function

        ''' <summary>
        ''' The inverse transform, scaled by 1/N, of a spectrum taken as conjugate-symmetric: bins 0
        ''' to N/2 are used as given, the others as the conjugates of their mirror bins. The result
        ''' is real.
        ''' </summary>
        Public Shared Function ifftsym(a As ILArray(Of complex)) As ILArray(Of Double)
            Dim n As Integer = a.Length
            Dim spectrum(n - 1) As NComplex
            For k As Integer = 0 To n \ 2
                spectrum(k) = New NComplex(a.data(k).real, a.data(k).imag)
                If k > 0 AndAlso k < n - k Then spectrum(n - k) = NComplex.Conjugate(spectrum(k))
            Next
            Fourier.Inverse(spectrum, FourierOptions.Matlab)
            Return New ILArray(Of Double)(Array.ConvertAll(spectrum, Function(x) x.Real), a.rows, a.cols)
        End Function

        Private Shared Function ToMatrix(a As ILArray(Of complex)) As Matrix(Of NComplex)
            Return Matrix(Of NComplex).Build.Dense(a.rows, a.cols, Array.ConvertAll(a.data, Function(x) New NComplex(x.real, x.imag)))
        End Function

        Private Shared Function FromMatrix(m As Matrix(Of NComplex)) As ILArray(Of complex)
            Return New ILArray(Of complex)(Array.ConvertAll(m.ToColumnMajorArray(), Function(x) New complex(x.Real, x.Imaginary)), m.RowCount, m.ColumnCount)
        End Function
    End Class
End Namespace
