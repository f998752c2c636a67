Imports ILNumerics

Partial Public Class SnP_Tool
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes every character in the set \ / : * ? " &lt; &gt; | from the typed name as soon
    ''' as it appears, so "D1/x" becomes "D1x". Those are the characters Windows does not allow
    ''' in file names. Writing Text raises TextChanged again, but the second pass finds nothing
    ''' to strip, so the recursion stops there.
    ''' </summary>
    Private Sub TextBox_PairName_TextChanged(sender As Object, e As EventArgs) Handles TextBox_PairName.TextChanged
        Dim pairName As String = TextBox_PairName.Text
        If pairName.IndexOf("\") >= 0 Or pairName.IndexOf("/") >= 0 Or pairName.IndexOf(":") >= 0 Or pairName.IndexOf("*") >= 0 Or pairName.IndexOf("?") >= 0 Or pairName.IndexOf("""") >= 0 Or pairName.IndexOf("<") >= 0 Or pairName.IndexOf(">") >= 0 Or pairName.IndexOf("|") >= 0 Then
            pairName = pairName.Replace("\", "").Replace("/", "").Replace(":", "").Replace("*", "").Replace("?", "").Replace("""", "").Replace("<", "").Replace(">", "").Replace("|", "")
            TextBox_PairName.Text = pairName
            ' Assigning Text moves the caret back to the start, so this puts it after the last
            ' character and typing can carry on.
            TextBox_PairName.Select(TextBox_PairName.Text.Length, 1)
        End If
        TextBox_PairName.Text = pairName
    End Sub

    ''' <summary>
    ''' Adds a pair only when a name and both ports are chosen. Names are compared trimmed and
    ''' case-insensitively, so " d1 " is refused if "D1" exists. Names that start with a digit
    ''' are refused. The pair list, the P1/P2 pair choices and the signal list are then
    ''' refreshed so they stay consistent with the new pair.
    ''' </summary>
    Private Sub Button_Add_DiffPair_Click(sender As Object, e As EventArgs) Handles Button_Add_DiffPair.Click
        Dim newPair() As String
        Dim i As Integer
        Dim col As Integer
        If TextBox_PairName.Text <> "" And ComboBox_p.SelectedIndex > -1 And ComboBox_n.SelectedIndex > -1 Then
            For i = 0 To DiffPair_list.Count - 1
                If DiffPair_list(i)(0).ToUpper() = TextBox_PairName.Text.Trim().ToUpper() Then
                    MsgBox("Name " & TextBox_PairName.Text & " already used, please try another name", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            Next
            ' The digit test reads the name as it is stored, trimmed.
            If Not "1234567890".IndexOf(TextBox_PairName.Text.Trim().FirstOrDefault()) < 0 Then
                MsgBox("Differential Pair Name could not start by number", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            DataGridView_DiffPair.Rows.Add(1)
            ' Pair entry layout used throughout: (0) name, (1) positive port, (2) negative
            ' port, with the ports kept as their combo-box text.
            newPair = New String(2) {}
            newPair(0) = TextBox_PairName.Text.Trim()
            newPair(1) = CStr(ComboBox_p.SelectedItem)
            newPair(2) = CStr(ComboBox_n.SelectedItem)
            DiffPair_list.Add(newPair)
            For col = 0 To 2
                ' Rows.Count - 2 points to the row just added when the grid keeps its blank
                ' new-entry row last.
                DataGridView_DiffPair(col, DataGridView_DiffPair.Rows.Count - 2).Value = newPair(col)
            Next
        Else
            Exit Sub
        End If
        ComboBox_p.Items.Clear()
        ComboBox_n.Items.Clear()
        ComboBox_p.Text = ""
        ComboBox_n.Text = ""
        ' Offers only ports not already in a pair. With 4 ports and pair (1,2), ComboBox_p
        ' lists 3 and 4. ComboBox_n is refilled by ComboBox_p's change handler.
        For port As Integer = 1 To NumberOfPorts
            Dim used As Boolean = False
            For pair As Integer = 0 To DiffPair_list.Count - 1
                If CDbl(DiffPair_list(pair)(1)) = port Or CDbl(DiffPair_list(pair)(2)) = port Then used = True
            Next
            If Not used Then ComboBox_p.Items.Add(port)
        Next
        If TestParameter_Selected.SelectedIndex > -1 Then TestParameter_Selected_SelectedIndexChanged(sender, e) Else updateTestPairList()
        updateSignalList()
    End Sub

    ''' <summary>
    ''' Resets the pair grid and offers every port from 1 to NumberOfPorts on both sides,
    ''' ignoring existing pairs. It also sets the grid's fonts, colours and alignment.
    ''' </summary>
    Private Sub setupDataGrid_DiffPair()
        DataGridView_DiffPair.Rows.Clear()
        ComboBox_p.Items.Clear()
        ComboBox_n.Items.Clear()
        ComboBox_p.Text = ""
        ComboBox_n.Text = ""
        For port As Integer = 1 To NumberOfPorts
            ComboBox_p.Items.Add(port)
            ComboBox_n.Items.Add(port)
        Next
        DataGridView_DiffPair.ColumnHeadersDefaultCellStyle.Font = New Font("Arial", 10.0F)
        DataGridView_DiffPair.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView_DiffPair.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView_DiffPair.DefaultCellStyle.Font = New Font("Arial", 10.0F)
        DataGridView_DiffPair.DefaultCellStyle.ForeColor = Color.Blue
        DataGridView_DiffPair.DefaultCellStyle.BackColor = Color.Silver
        DataGridView_DiffPair.ScrollBars = ScrollBars.Both
    End Sub

    ''' <summary>
    ''' Rebuilds the positive-port choices from DiffPair_list, leaving out any port already used
    ''' by a pair. ComboBox_n is left empty until a positive port is picked.
    ''' </summary>
    Private Sub setupDiffPair()
        ComboBox_p.Items.Clear()
        ComboBox_n.Items.Clear()
        ComboBox_p.Text = ""
        ComboBox_n.Text = ""
        For port As Integer = 1 To NumberOfPorts
            Dim used As Boolean = False
            For pair As Integer = 0 To DiffPair_list.Count - 1
                If CDbl(DiffPair_list(pair)(1)) = port Or CDbl(DiffPair_list(pair)(2)) = port Then used = True
            Next
            If Not used Then ComboBox_p.Items.Add(port)
        Next
    End Sub

    ''' <summary>
    ''' Chooses the parameter types by port count. One or two ports get S and Z only. Three
    ''' ports add the types that combine a single port with a pair. Four or more use
    ''' AllTestParameters. P1/P2 are enabled to match, and both are emptied until a type is
    ''' picked.
    ''' </summary>
    Private Sub setupDataGrid_TestName()
        DataGridView_TestName.Rows.Clear()
        If NumberOfPorts = 1 Then
            TestParameters = New String() {"S", "Z"}
            ComboBox_P1.Enabled = False
            ComboBox_P1.SelectedItem = 1
            ComboBox_P2.Enabled = False
        ElseIf NumberOfPorts = 2 Then
            TestParameters = New String() {"S", "Z"}
            ComboBox_P1.Enabled = True
            ComboBox_P2.Enabled = False
        ElseIf NumberOfPorts = 3 Then
            TestParameters = New String() {"S", "Z", "SSD", "SSC", "SDS", "SCS", "CMRR1", "CMRR2"}
            ComboBox_P1.Enabled = True
            ComboBox_P2.Enabled = True
        Else
            TestParameters = AllTestParameters
            ComboBox_P1.Enabled = True
            ComboBox_P2.Enabled = True
        End If
        TestParameter_Selected.Items.Clear()
        Dim i As Integer
        For i = 0 To TestParameters.Length - 1
            TestParameter_Selected.Items.Add(TestParameters(i))
        Next
        ComboBox_P1.Items.Clear()
        ComboBox_P2.Items.Clear()
        ComboBox_P1.Text = ""
        ComboBox_P2.Text = ""
        DataGridView_TestName.ColumnHeadersDefaultCellStyle.Font = New Font("Arial", 10.0F)
        DataGridView_TestName.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView_TestName.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridView_TestName.DefaultCellStyle.Font = New Font("Arial", 10.0F)
        DataGridView_TestName.DefaultCellStyle.ForeColor = Color.Blue
        DataGridView_TestName.DefaultCellStyle.BackColor = Color.Silver
        DataGridView_TestName.ScrollBars = ScrollBars.Both
    End Sub

    ''' <summary>
    ''' Also runs on TextChanged. When nothing is selected, CInt of Nothing gives 0, so no port
    ''' is excluded for the positive side. The negative list is the unpaired ports other than
    ''' the positive one, so with 4 ports, pair (1,2) and positive 3, it holds only 4.
    ''' </summary>
    Private Sub ComboBox_p_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_p.SelectedIndexChanged, ComboBox_p.TextChanged
        Dim previousPort As Object = ComboBox_n.SelectedItem
        Dim positivePort As Integer = CInt(ComboBox_p.SelectedItem)
        ComboBox_n.Items.Clear()
        ComboBox_n.Text = ""
        For port As Integer = 1 To NumberOfPorts
            Dim used As Boolean = False
            For pair As Integer = 0 To DiffPair_list.Count - 1
                If CDbl(DiffPair_list(pair)(1)) = port Or CDbl(DiffPair_list(pair)(2)) = port Then used = True
            Next
            If positivePort = port Then used = True
            If Not used Then ComboBox_n.Items.Add(port)
        Next
        ' Keeps the previous negative port if the new list still offers it; otherwise the
        ' selection is cleared.
        ComboBox_n.SelectedItem = previousPort
    End Sub

    ''' <summary>
    ''' Finds the first row that has any selected cell and records it. The blank new-entry row
    ''' has no DiffPair_list entry, so clicking it clears the prompt.
    ''' </summary>
    Private Sub DataGridView_DiffPair_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView_DiffPair.CellMouseClick
        Dim found As Boolean = False
        Dim row As Integer = 0
        For row = 0 To DataGridView_DiffPair.Rows.Count - 1
            For col As Integer = 0 To DataGridView_DiffPair.Columns.Count - 1
                If DataGridView_DiffPair.Rows(row).Cells(col).Selected Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                DiffPair_row_selected = row
                If DiffPair_list.Count > row Then
                    Prompt_Main.Text = "Differential Pair: " & DiffPair_list(row)(0) & " is selected."
                Else
                    Prompt_Main.Text = ""
                End If
                Exit For
            End If
        Next
        ' Processes pending window messages so the new prompt text is painted right away.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Works like the pair grid handler. TestName_selected is updated only when the clicked row
    ''' has a TestName_list entry.
    ''' </summary>
    Private Sub DataGridView_TestName_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView_TestName.CellMouseClick
        Dim found As Boolean = False
        Dim row As Integer = 0
        For row = 0 To DataGridView_TestName.Rows.Count - 1
            For col As Integer = 0 To DataGridView_TestName.Columns.Count - 1
                If DataGridView_TestName.Rows(row).Cells(col).Selected Then
                    found = True
                    Exit For
                End If
            Next
            If found Then
                TestName_row_selected = row
                If TestName_list.Count > row Then
                    Prompt_Main.Text = "Test Name: " & TestName_list(row)(0) & " is selected."
                    TestName_selected = TestName_list(row)(0)
                Else
                    Prompt_Main.Text = ""
                End If
                Exit For
            End If
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The guard needs a recorded row that exists in DiffPair_list; a delete clears the record,
    ''' so the next delete needs a new click. List and grid rows are removed at the same index,
    ''' which relies on the two staying in the same order. Tests that named the removed pair stay
    ''' in TestName_list, but updateSignalList drops them.
    ''' </summary>
    Private Sub Button_Remove_DiffPair_Click(sender As Object, e As EventArgs) Handles Button_Remove_DiffPair.Click
        If DiffPair_row_selected > -1 And Not DiffPair_list.Count < DiffPair_row_selected + 1 Then
            DiffPair_list.RemoveAt(DiffPair_row_selected)
            DataGridView_DiffPair.Rows.RemoveAt(DiffPair_row_selected)
            DiffPair_row_selected = -1
            DataGridView_DiffPair.Refresh()
        Else
            Exit Sub
        End If
        ' Only the positive list is rebuilt here. The freed ports return to the choices, and
        ' the negative list follows once a positive port is picked.
        ComboBox_p.Items.Clear()
        ComboBox_p.Text = ""
        For port As Integer = 1 To NumberOfPorts
            Dim used As Boolean = False
            For pair As Integer = 0 To DiffPair_list.Count - 1
                If CDbl(DiffPair_list(pair)(1)) = port Or CDbl(DiffPair_list(pair)(2)) = port Then used = True
            Next
            If Not used Then ComboBox_p.Items.Add(port)
        Next
        If TestParameter_Selected.SelectedIndex > -1 Then TestParameter_Selected_SelectedIndexChanged(sender, e) Else updateTestPairList()
        updateSignalList()
    End Sub

    ''' <summary>
    ''' Fills both P1 and P2 with pair names, in DiffPair_list order. TestParameter_Selected
    ''' then replaces one side with port numbers for the single-ended/pair types.
    ''' </summary>
    Private Sub updateTestPairList()
        ComboBox_P1.Items.Clear()
        ComboBox_P2.Items.Clear()
        ComboBox_P1.Text = ""
        ComboBox_P2.Text = ""
        For pair As Integer = 0 To DiffPair_list.Count - 1
            ComboBox_P1.Items.Add(DiffPair_list(pair)(0))
            ComboBox_P2.Items.Add(DiffPair_list(pair)(0))
        Next
    End Sub

    ''' <summary>
    ''' Resolves each test into numeric ports. Columns 2 and 3 of a test hold either port
    ''' numbers or pair names, depending on the type in column 1. Tests whose pair name no
    ''' longer exists, or whose ports exceed NumberOfPorts, are left out. CInt raises an
    ''' exception if a port column is not numeric.
    ''' </summary>
    Private Sub updateSignalList()
        Signal_list.Clear()
        If TestName_list.Count > 0 Then
            For test As Integer = 0 To TestName_list.Count - 1
                Dim port1Pos As Integer = 0
                Dim port1Neg As Integer = 0
                Dim port2Pos As Integer = 0
                Dim port2Neg As Integer = 0
                Dim port1Name As String = TestName_list(test)(2)
                Dim port2Name As String = TestName_list(test)(3)
                Dim found1 As Boolean = False
                Dim found2 As Boolean = False
                Dim inRange As Boolean = False
                Dim signal() As String
                ' S and Z use plain port numbers. Both negatives stay 0, which still passes
                ' the range check.
                If TestName_list(test)(1).ToUpper() = "S" Or TestName_list(test)(1).ToUpper() = "Z" Then
                    found1 = True
                    found2 = True
                    port1Pos = CInt(TestName_list(test)(2))
                    port2Pos = CInt(TestName_list(test)(3))
                ElseIf TestName_list(test)(1).ToUpper() = "SSD" Or TestName_list(test)(1).ToUpper() = "SSC" Or TestName_list(test)(1).ToUpper() = "CMRR2" Then
                    found1 = True
                    port1Pos = CInt(TestName_list(test)(2))
                    If DiffPair_list.Count > 0 Then
                        For pair As Integer = 0 To DiffPair_list.Count - 1
                            ' Pair names match without regard to case. If several pairs match,
                            ' the last one wins.
                            If DiffPair_list(pair)(0).ToUpper() = port2Name.ToUpper() Then
                                found2 = True
                                port2Pos = CInt(DiffPair_list(pair)(1))
                                port2Neg = CInt(DiffPair_list(pair)(2))
                            End If
                        Next
                    End If
                ElseIf TestName_list(test)(1).ToUpper() = "SDS" Or TestName_list(test)(1).ToUpper() = "SCS" Or TestName_list(test)(1).ToUpper() = "CMRR1" Then
                    found2 = True
                    port2Pos = CInt(TestName_list(test)(3))
                    If DiffPair_list.Count > 0 Then
                        For pair As Integer = 0 To DiffPair_list.Count - 1
                            If DiffPair_list(pair)(0).ToUpper() = port1Name.ToUpper() Then
                                found1 = True
                                port1Pos = CInt(DiffPair_list(pair)(1))
                                port1Neg = CInt(DiffPair_list(pair)(2))
                            End If
                        Next
                    End If
                Else
                    ' All other types treat both columns as pair names. Both must resolve for
                    ' the test to produce a signal.
                    If DiffPair_list.Count > 0 Then
                        For pair As Integer = 0 To DiffPair_list.Count - 1
                            If DiffPair_list(pair)(0).ToUpper() = port1Name.ToUpper() Then
                                found1 = True
                                port1Pos = CInt(DiffPair_list(pair)(1))
                                port1Neg = CInt(DiffPair_list(pair)(2))
                            End If
                            If DiffPair_list(pair)(0).ToUpper() = port2Name.ToUpper() Then
                                found2 = True
                                port2Pos = CInt(DiffPair_list(pair)(1))
                                port2Neg = CInt(DiffPair_list(pair)(2))
                            End If
                        Next
                    End If
                End If
                ' There is no lower bound: any value up to NumberOfPorts passes, including the
                ' 0 negatives of unpaired ports.
                If port1Pos <= NumberOfPorts And port2Pos <= NumberOfPorts And port1Neg <= NumberOfPorts And port2Neg <= NumberOfPorts Then inRange = True
                signal = New String(7) {}
                If found1 And found2 And inRange Then
                    signal(0) = TestName_list(test)(0)
                    signal(1) = TestName_list(test)(1)
                    signal(2) = CStr(port1Pos)
                    signal(3) = CStr(port1Neg)
                    signal(4) = CStr(port2Pos)
                    signal(5) = CStr(port2Neg)
                    signal(6) = TestName_list(test)(4)
                    signal(7) = TestName_list(test)(5)
                    Signal_list.Add(signal)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets what P1 and P2 offer so it matches how updateSignalList reads columns 2 and 3. S/Z
    ''' get port numbers on both sides. SSD/SSC/CMRR2 get a port on P1 and a pair on P2.
    ''' SDS/SCS/CMRR1 get a pair on P1 and a port on P2. Other types get pairs on both sides.
    ''' </summary>
    Private Sub TestParameter_Selected_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TestParameter_Selected.SelectedIndexChanged
        If TestParameter_Selected.SelectedItem.toupper() = "S" Or TestParameter_Selected.SelectedItem.toupper() = "Z" Then
            ComboBox_P1.Items.Clear()
            ComboBox_P2.Items.Clear()
            ComboBox_P1.Text = ""
            ComboBox_P2.Text = ""
            For port As Integer = 1 To NumberOfPorts
                ComboBox_P1.Items.Add(port)
                ComboBox_P2.Items.Add(port)
            Next
        ElseIf TestParameter_Selected.SelectedItem.toupper() = "SSD" Or TestParameter_Selected.SelectedItem.toupper() = "SSC" Or TestParameter_Selected.SelectedItem.toupper() = "CMRR2" Then
            ' Both lists are filled with pair names first, and then P1 alone is switched to
            ' port numbers.
            updateTestPairList()
            ComboBox_P1.Items.Clear()
            ComboBox_P1.Text = ""
            For port As Integer = 1 To NumberOfPorts
                ComboBox_P1.Items.Add(port)
            Next
        ElseIf TestParameter_Selected.SelectedItem.toupper() = "SDS" Or TestParameter_Selected.SelectedItem.toupper() = "SCS" Or TestParameter_Selected.SelectedItem.toupper() = "CMRR1" Then
            updateTestPairList()
            ComboBox_P2.Items.Clear()
            ComboBox_P2.Text = ""
            For port As Integer = 1 To NumberOfPorts
                ComboBox_P2.Items.Add(port)
            Next
        Else
            updateTestPairList()
        End If
        ' The rise-time control is shown only for types whose name contains Z.
        If TestParameter_Selected.SelectedItem.toupper().indexof("Z") >= 0 Then
            RiseTime_Setting.Visible = True
            Z_Setting.Visible = True
        Else
            RiseTime_Setting.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Removes the test at the recorded row from both the list and the grid, which relies on
    ''' the two staying in the same order, and clears the record. Then it rebuilds the signals so
    ''' the removed test drops out.
    ''' </summary>
    Private Sub Button_RemoveTestName_Click(sender As Object, e As EventArgs) Handles Button_RemoveTestName.Click
        If TestName_row_selected > -1 And Not TestName_list.Count < TestName_row_selected + 1 Then
            TestName_list.RemoveAt(TestName_row_selected)
            DataGridView_TestName.Rows.RemoveAt(TestName_row_selected)
            TestName_row_selected = -1
            DataGridView_TestName.Refresh()
        Else
            Exit Sub
        End If
        updateSignalList()
    End Sub
End Class
