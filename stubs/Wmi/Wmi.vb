' Stand-in for the Windows Management Instrumentation host service, which Mono cannot reach (there
' is no COM). This module lies in the global namespace, so the program's unqualified call
' GetObject("winmgmts:...") binds to it before Microsoft.VisualBasic.Interaction.GetObject. Its
' ExecQuery answers the program's Win32_Processor query with this machine's processors, read from
' /proc/cpuinfo.
Imports System.IO

Public Module WmiMoniker
    Public Function GetObject(PathName As String) As Object
        Return New WmiService()
    End Function
End Module

Public Class WmiService
    ''' <summary>
    ''' One processor per physical package id, or one where the machine gives none.
    ''' </summary>
    Public Function ExecQuery(query As String) As Object
        Dim blocks As String() = File.ReadAllText("/proc/cpuinfo").Split({vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim processors As IEnumerable(Of Dictionary(Of String, String)) = blocks.Select(AddressOf ReadFields)
        Return processors.GroupBy(Function(fields) Value(fields, "physical id")).Select(Function(package) New Win32Processor(package.First())).ToList()
    End Function

    Private Shared Function ReadFields(block As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each line As String In block.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim colon As Integer = line.IndexOf(":"c)
            If colon > 0 Then fields(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
        Next
        Return fields
    End Function

    Friend Shared Function Value(fields As Dictionary(Of String, String), key As String) As String
        Dim found As String = Nothing
        Return If(fields.TryGetValue(key, found), found, "")
    End Function
End Class

Public Class Win32Processor
    ' Vendor, family, model and stepping on x86; implementer, variant, part and revision on Arm.
    Private Shared ReadOnly IdentityKeys As String() = {"vendor_id", "cpu family", "model", "stepping", "CPU implementer", "CPU variant", "CPU part", "CPU revision"}
    Private ReadOnly id As String

    Friend Sub New(fields As Dictionary(Of String, String))
        id = String.Join("-", IdentityKeys.Where(Function(key) fields.ContainsKey(key)).Select(Function(key) fields(key)))
    End Sub

    Public Function ProcessorId() As String
        Return id
    End Function
End Class
