''' <summary>
''' Reads a text file into a string array, one entry per line with tabs removed and ends trimmed. A
''' read failure shows a message box and returns False.
''' </summary>
Public Module ImportTXT_data
    Public Function ImportTXT(filename As String,
        ByRef data As String()) As Boolean
        Dim Delimiter As Char = vbTab
        Dim lines() As String

        Try
            lines = IO.File.ReadAllLines(filename)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Dim text As New List(Of String)
        For Each line As String In lines
            line = line.Replace(Delimiter, "")
            line = Trim(line)
            text.Add(line)
        Next

        data = text.ToArray
        Return True

    End Function
End Module
