Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

' Drives the program's window as a user would: makes the form in a scratch working folder,
' answers its file dialogs with a queued path, reads and closes its message boxes, and calls its
' private handlers and fields by name.
Friend Class Desk
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Form As SnP_Tool
    Public ReadOnly Answers As New Queue(Of String)
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' Makes the form in a new working folder, with License.config holding the given text if any.
    ''' </summary>
    Public Sub New(Optional licence As String = Nothing)
        Folder = Path.Combine(Path.GetTempPath(), "snp_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Directory.SetCurrentDirectory(Folder)
        If licence IsNot Nothing Then File.WriteAllText("License.config", licence)
        AddHandler Application.Idle, AddressOf Answer
        Form = New SnP_Tool()
        ' Mono would otherwise open the file dialog in the last folder kept in ~/.mono, where
        ' Open does nothing once that folder is gone.
        Form.OpenFileDialog1.InitialDirectory = Folder
    End Sub

    ''' <summary>
    ''' A window with four.s4p loaded and the pairs A (ports 1, 2) and B (ports 3, 4).
    ''' </summary>
    Public Shared Function WithPairs() As Desk
        Dim desk As New Desk()
        desk.Click("Load_SnP_Click", Data("four.s4p"))
        desk.AddPair("A", 1, 2)
        desk.AddPair("B", 3, 4)
        Return desk
    End Function

    Public Shared Function Data(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    Public Shared Function Wave(name As String, start As Double, delta As Double, re As Double(), Optional im As Double() = Nothing) As Waveform
        If im Is Nothing Then Return New Waveform(New XData("GHz", start, delta), New YData(name, "V", re))
        Return New Waveform(New XData("GHz", start, delta), New YData(name, "Real", re, "Imag", im))
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each open As Form In Application.OpenForms
            If Not open.Visible Then Continue For
            If open.GetType().Name = "DialogForm" Then
                Dim dialog As Object = Reach(open, "owner")
                CType(Reach(dialog, "fileNameComboBox"), ComboBox).Text = Answers.Dequeue()
                CType(Reach(dialog, "openSaveButton"), Button).PerformClick()
                Exit For
            ElseIf open.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Reach(open, "msgbox_text")))
                open.DialogResult = DialogResult.OK
                Exit For
            End If
        Next
    End Sub

    Private Shared Function Reach(target As Object, name As String) As Object
        Dim type As Type = target.GetType()
        While type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public) Is Nothing
            type = type.BaseType
        End While
        Return type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(target)
    End Function

    Public Function Field(name As String) As Object
        Return Reach(Form, name)
    End Function

    Public ReadOnly Property Signals As List(Of String())
        Get
            Return CType(Field("Signal_list"), List(Of String()))
        End Get
    End Property

    ''' <summary>
    ''' Calls a handler of the form by name, as its event would; a file dialog that it opens is
    ''' answered with the given path.
    ''' </summary>
    Public Sub Click(handler As String, Optional answer As String = Nothing, Optional e As EventArgs = Nothing)
        If answer IsNot Nothing Then Answers.Enqueue(answer)
        Dim method As MethodInfo = GetType(SnP_Tool).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Dim args As Object() = If(method.GetParameters().Length = 0, {}, {Form, If(e, EventArgs.Empty)})
        Try
            method.Invoke(Form, args)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
        End Try
        Application.DoEvents()
    End Sub

    Public Sub AddPair(name As String, p As Integer, n As Integer)
        Form.TextBox_PairName.Text = name
        Form.ComboBox_p.SelectedItem = p
        Form.ComboBox_n.SelectedItem = n
        Click("Button_Add_DiffPair_Click")
    End Sub

    Public Sub AddTest(name As String, parameter As String, p1 As Object, p2 As Object, Optional zref As Decimal = 50)
        Form.TextBox_TestName.Text = name
        Form.TestParameter_Selected.SelectedItem = parameter
        Form.ComboBox_P1.SelectedItem = p1
        Form.ComboBox_P2.SelectedItem = p2
        Form.Z_Setting.Value = zref
        Click("Button_AddTestName_Click")
    End Sub

    ''' <summary>
    ''' Selects the first cell of a grid row and calls the handler of that click.
    ''' </summary>
    Public Sub SelectRow(grid As DataGridView, row As Integer, handler As String)
        grid.ClearSelection()
        grid.Rows(row).Cells(0).Selected = True
        Click(handler, Nothing, New DataGridViewCellEventArgs(0, row))
    End Sub

    ''' <summary>
    ''' Clicks the first cell of a grid row with the left button, passing the press, click and
    ''' release to the grid in the order the window does.
    ''' </summary>
    Public Sub ClickRow(grid As DataGridView, row As Integer)
        Dim cell As Drawing.Rectangle = grid.GetCellDisplayRectangle(0, row, False)
        Dim press As New MouseEventArgs(MouseButtons.Left, 1, cell.X + 2, cell.Y + 2, 0)
        For Each name In {"OnMouseDown", "OnMouseClick", "OnMouseUp"}
            GetType(DataGridView).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {press})
        Next
        Application.DoEvents()
    End Sub

    Public Sub Plot(row As Integer)
        SelectRow(Form.DataGridView_TestName, row, "DataGridView_TestName_CellDoubleClick")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Application.Idle, AddressOf Answer
        Form.Dispose()
    End Sub
End Class
