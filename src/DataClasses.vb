Imports ILNumerics

''' <summary>
''' Holds sampled waveform data. YData pairs one or two equal-length Double arrays with unit labels
''' and a name. XData describes the shared X axis only by its start and step, computing each X value
''' when asked, so Y index i lines up with XData(i).
''' </summary>
Public Class YData
    Public Sub New(ByVal name As String, ByVal primaryUnits As String, ByVal primaryData() As Double)
        Me.name = name
        Me.primaryUnits = primaryUnits
        Me.primaryData = primaryData
    End Sub
    Public Sub New(ByVal name As String, ByVal primaryUnits As String, ByVal primaryData() As Double,
                   ByVal secondaryUnits As String, ByVal secondaryData() As Double)
        ' The two-array form requires equal lengths so primaryData(i) and secondaryData(i) always
        ' pair as one point; the single-array constructor leaves the secondary members Nothing.
        If secondaryData.Length <> primaryData.Length Then
            Throw New Exception("Could not create waveform. Data arrays do not match.")
        End If
        Me.name = name
        Me.primaryUnits = primaryUnits
        Me.secondaryUnits = secondaryUnits
        Me.primaryData = primaryData
        Me.secondaryData = secondaryData
    End Sub
    Public Property primaryUnits As String
    Public Property secondaryUnits As String
    Public Property primaryData As Double()
    Public Property secondaryData As Double()
    Public Property name As String

    Public ReadOnly Property NumberPoints As Integer
        Get
            Return primaryData.Length
        End Get
    End Property


End Class

Public Class XData
    Public Sub New(ByVal units As String, ByVal start As Double, ByVal delta As Double)
        Me.Start = start
        Me.Delta = delta
        Me.Units = units
    End Sub
    Public Property Units As String

    Public Property Delta As Double

    Public Property Start As Double

    Default Public ReadOnly Property Item(ByVal index As Integer) As Double
        Get
            ' Example: Start 1e9, Delta 1e7 and index 3 give 1.03e9.
            Return Start + (Delta * index)
        End Get
    End Property

End Class
