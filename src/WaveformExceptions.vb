Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Represents a group of exceptions that can be thrown during debugging, for example where data is copied from one waveform to another or when 
''' two waveforms are concatenated.
''' </summary>
Public Class WaveformExceptions
    ''' <summary>
    ''' Stored from the constructor and embedded in the Complex and NotComplex messages.
    ''' </summary>
    Dim name As String
    ''' <summary>
    ''' An expression that cannot be concatenated (due to incompatible x-axis data) was attemped.
    ''' </summary>
    Public Shared ReadOnly XDataIncompatible As New Exception("Incompatible x-data.")
    ''' <summary>
    ''' Shared ReadOnly fields, so every throw of one of these reuses the same Exception object and
    ''' message.
    ''' </summary>
    Public Shared ReadOnly YDataIncompatible As New Exception("Incompatible y-data.")
    ''' <summary>
    ''' A waveform in the parent collection could not be concatenated properly. An error was returned
    ''' </summary>
    Public Shared ReadOnly ErrorCodeConcat As New Exception("Waveform error occured during concatenation")
    ''' <summary>
    ''' The original collections to be concatenated were modified during the process.
    ''' </summary>
    Public Shared ReadOnly OriginalCollectionsModified As New Exception("Original collections modified during concatenation")
    ''' <summary>
    ''' The final concatenated collection has lost some data during concatenation.
    ''' </summary>
    Public Shared ReadOnly DataLostDuringConcat As New Exception("Data lost during concatenation")
    ''' <summary>
    ''' Can't perform the operation on the named waveform as it is a complex waveform.
    ''' </summary>
    Public ReadOnly Complex As Exception
    ''' <summary>
    ''' Can't perform the operation on the named waveform as it is a non-complex waveform.
    ''' </summary>
    Public ReadOnly NotComplex As Exception
    ''' <summary>
    ''' Builds per-waveform exceptions: for example, the name "S21" produces the Complex message
    ''' "Can't perform this operation on the complex waveform S21."
    ''' </summary>
    Public Sub New(ByVal wfmName As String)
        name = wfmName
        Complex = New Exception("Can't perform this operation on the complex waveform " & name & ".")
        NotComplex = New Exception("Can't perform this operation on the non-complex waveform " & name & ".")
    End Sub
End Class
