''' <summary>
''' Each mode fixes how long a convolution result is from its input lengths: with inputs of 5 and 3
''' points, Full returns 7 values, Valid 3 and Same 5.
''' </summary>
Public Enum FilterMode

    ' The output has the size max(length(a)+length(b)-1, length(data)).
    ''' <summary>
    ''' The output of returned array has the size max(a.Length+b.Length-1, data.Length, ...).
    ''' </summary>
    Full

    ' The output is only those values that did not rely upon zero padding at the edges.
    ''' <summary>
    ''' The output of returned array is only those values that did not rely upon zero padding at the edges.
    ''' </summary>
    Valid

    ' The output is the middle values with size = max(length(data))
    ''' <summary>
    ''' The output of returned array has the same size = max(data.Length, ...).
    ''' </summary>
    Same
End Enum
