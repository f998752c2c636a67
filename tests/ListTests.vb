Imports System.IO
Imports Xunit

''' <summary>
''' Exercises the pair and test-name lists of the window through Desk, which loads a Touchstone
''' file, fills the form's boxes and calls its handlers by name. Each test reads the grids back
''' through Rows and the combo boxes through Items, then compares them as comma-joined strings. Desk
''' collects the text of each message box it closes, so a refused add shows up as an unchanged grid
''' plus, where the handler speaks, one more entry in Messages. Every test owns a fresh Desk in a
''' Using block, so each starts from an empty form in its own working folder.
''' </summary>
Public Class ListTests
    ''' <summary>
    ''' Rows skips the placeholder row that a grid keeps for typing (IsNewRow) and joins the cell
    ''' values, so a row A, 1, 2 reads "A,1,2". A cell holding Nothing joins as an empty field,
    ''' which is why some expected rows end in a comma.
    ''' </summary>
    Private Shared Function Rows(grid As Windows.Forms.DataGridView) As String()
        Return grid.Rows.Cast(Of Windows.Forms.DataGridViewRow)().Where(Function(row) Not row.IsNewRow).
            Select(Function(row) String.Join(",", row.Cells.Cast(Of Windows.Forms.DataGridViewCell)().Select(Function(cell) cell.Value))).ToArray()
    End Function

    Private Shared Function Items(box As Windows.Forms.ComboBox) As String()
        ' CStr turns the integer port items into "1", "2" and so on, so port boxes and pair-name
        ' boxes compare alike.
        Return box.Items.Cast(Of Object)().Select(Function(item) CStr(item)).ToArray()
    End Function

    <Fact>
    Public Sub PairsAreAddedOfferedAndDeleted()
        Using desk As New Desk()
            desk.Click("Load_SnP_Click", Desk.Data("four.s4p"))
            desk.AddPair("A", 1, 2)
            ' Once A holds ports 1 and 2, p offers only 3 and 4. After 3 is chosen for p, n offers
            ' only 4, never the port already taken by p.
            Assert.Equal({"3", "4"}, Items(desk.Form.ComboBox_p))
            desk.Form.ComboBox_p.SelectedItem = 3
            Assert.Equal({"4"}, Items(desk.Form.ComboBox_n))
            desk.AddPair("B", 3, 4)
            Assert.Equal({"A,1,2", "B,3,4"}, Rows(desk.Form.DataGridView_DiffPair))
            ' ClickRow sends real mouse events, so the grid moves its own selection to row 1
            ' before Remove. Remove then deletes B and hands ports 3 and 4 back to the p box.
            desk.ClickRow(desk.Form.DataGridView_DiffPair, 1)
            desk.Click("Button_Remove_DiffPair_Click")
            Assert.Equal({"A,1,2"}, Rows(desk.Form.DataGridView_DiffPair))
            Assert.Equal({"3", "4"}, Items(desk.Form.ComboBox_p))
        End Using
    End Sub

    <Fact>
    Public Sub AddPairRefusesEmptyUsedAndDigitNamesAndStripsForbiddenCharacters()
        Using desk As New Desk()
            desk.Click("Load_SnP_Click", Desk.Data("four.s4p"))
            desk.Form.TextBox_PairName.Text = "A<:>|"
            ' The characters are dropped as they are typed, before any Add is clicked.
            Assert.Equal("A", desk.Form.TextBox_PairName.Text)
            desk.AddPair("A", 1, 2)
            desk.AddPair("", 3, 4)
            desk.AddPair(" a ", 3, 4)
            desk.AddPair("2B", 3, 4)
            ' All three adds are refused. " a " counts as the existing A, so names are compared
            ' trimmed and regardless of case. "2B" is refused for its leading digit. The empty
            ' name is refused without a message, which is why there are only two.
            Assert.Equal({"A,1,2"}, Rows(desk.Form.DataGridView_DiffPair))
            Assert.Equal(2, desk.Messages.Count)
            Assert.Contains("already used", desk.Messages(0))
            Assert.Contains("could not start by number", desk.Messages(1))
        End Using
    End Sub

    <Fact>
    Public Sub PairFilesAreSavedAndLoadedSkippingBadRows()
        Using desk As Desk = Desk.WithPairs()
            Dim saved As String = Path.Combine(desk.Folder, "pairs.txt")
            ' Desk queues the path as the answer to the save dialog. The file gets one CRLF-ended
            ' line per row.
            desk.Click("Button_Save_DiffPair_Click", saved)
            Assert.Equal("A,1,2" & vbCrLf & "B,3,4" & vbCrLf, File.ReadAllText(saved))
            File.WriteAllLines(saved, {"C,2,1", "D,3,3", "E,x,4", "F,3.0,4"})
            desk.Click("Button_Load_DiffPair_Click", saved)
            ' Only C (ports reversed) and F ("3.0" read as 3) are kept. D pairs a port with itself
            ' and E has a non-numeric port. Both are dropped silently, as the single message
            ' counted later shows.
            Assert.Equal({"C,2,1", "F,3,4"}, Rows(desk.Form.DataGridView_DiffPair))
            ' The loaded pairs replace A and B, and they are now what P1 offers.
            Assert.Equal({"C", "F"}, Items(desk.Form.ComboBox_P1))
            File.WriteAllLines(saved, {"G,1"})
            desk.Click("Button_Load_DiffPair_Click", saved)
            ' A two-field line stops the load with this message and leaves the grid exactly as it
            ' was.
            Assert.Contains("Data Length < 3 Error!", Assert.Single(desk.Messages))
            Assert.Equal({"C,2,1", "F,3,4"}, Rows(desk.Form.DataGridView_DiffPair))
        End Using
    End Sub

    <Fact>
    Public Sub TestNamesFollowTheParameterAndTheSignalListFollowsEveryChange()
        Using desk As Desk = Desk.WithPairs()
            Dim form As SnP_Tool = desk.Form
            ' Each entry gives a parameter, then what P1 and P2 should offer. S wants ports on
            ' both sides, SSD a port then a pair, SDS a pair then a port, and SDD pairs on both
            ' sides.
            For Each choice In {({"S", "1,2,3,4", "1,2,3,4"}), ({"SSD", "1,2,3,4", "A,B"}), ({"SDS", "A,B", "1,2,3,4"}), ({"SDD", "A,B", "A,B"})}
                form.TestParameter_Selected.SelectedItem = choice(0)
                Assert.Equal({choice(1), choice(2)}, {String.Join(",", Items(form.ComboBox_P1)), String.Join(",", Items(form.ComboBox_P2))})
            Next
            desk.AddTest("imp", "Z", 1, 1, 100)
            desk.AddTest("dd", "SDD", "A", "B", 75)
            Assert.Equal({"imp,Z,1,1,100,50", "dd,SDD,A,B,75,"}, Rows(form.DataGridView_TestName))
            ' In the signal list, a pair name expands to its two ports, so A,B becomes 1,2,3,4. A
            ' lone port is followed by 0, so 1,1 becomes 1,0,1,0.
            Assert.Equal({"imp,Z,1,0,1,0,100,50", "dd,SDD,1,2,3,4,75,"}, desk.Signals.Select(Function(row) String.Join(",", row)))
            desk.ClickRow(form.DataGridView_DiffPair, 1)
            desk.Click("Button_Remove_DiffPair_Click")
            ' Removing pair B drops dd from the signal list, yet dd stays in the test-name grid,
            ' as the later check shows.
            Assert.Equal({"imp"}, desk.Signals.Select(Function(row) row(0)))
            desk.ClickRow(form.DataGridView_TestName, 0)
            desk.Click("Button_RemoveTestName_Click")
            desk.Click("Button_RemoveTestName_Click")
            ' The first Remove deletes imp. The second leaves dd in place, and the signal list
            ' ends empty.
            Assert.Equal({"dd,SDD,A,B,75,"}, Rows(form.DataGridView_TestName))
            Assert.Empty(desk.Signals)
        End Using
    End Sub

    <Fact>
    Public Sub AddTestRefusesEmptyAndUsedNamesAndStripsForbiddenCharacters()
        Using desk As New Desk()
            desk.Click("Load_SnP_Click", Desk.Data("two.s2p"))
            desk.Form.TextBox_TestName.Text = "I/L?"
            Assert.Equal("IL", desk.Form.TextBox_TestName.Text)
            desk.AddTest("IL", "S", 2, 1)
            ' The empty name is refused silently. " il" is refused as a copy of IL, which gives
            ' the only message.
            desk.AddTest("", "S", 1, 1)
            desk.AddTest(" il", "S", 1, 1)
            Assert.Equal({"IL,S,2,1,50,"}, Rows(desk.Form.DataGridView_TestName))
            Assert.Contains("already used", Assert.Single(desk.Messages))
        End Using
    End Sub

    <Fact>
    Public Sub TestNameFilesAreSavedAndLoadedKeepingValidRows()
        Using desk As Desk = Desk.WithPairs()
            desk.AddTest("imp", "Z", 2, 2, 50)
            Dim saved As String = Path.Combine(desk.Folder, "tests.txt")
            desk.Click("Button_SaveTestName_Click", saved)
            ' A Z test saves six fields. Its last field is 50 here, while an S or SDD test leaves
            ' that field empty.
            Assert.Equal("imp,Z,2,2,50,50" & vbCrLf, File.ReadAllText(saved))
            ' Only il ("2.0" read as 2) and dd (the same pair on both sides) survive. Rows with
            ' port 0, the unknown XYZ, port "1A", zref -5 and the zz row are all dropped. No
            ' message is shown, and the signal list is rebuilt to match.
            File.WriteAllLines(saved, {"il,S,2.0,1,50,", "bad,S,0,1,50,", "odd,XYZ,1,1,50,", "dd,SDD,A,A,50,", "ssd,SSD,1,1A,50,", "zz,Z,1,1,50,", "rl,S,1,1,-5,"})
            desk.Click("Button_LoadTestName_Click", saved)
            Assert.Equal({"il,S,2,1,50,", "dd,SDD,A,A,50,"}, Rows(desk.Form.DataGridView_TestName))
            Assert.Equal({"il", "dd"}, desk.Signals.Select(Function(row) row(0)))
            File.WriteAllLines(saved, {"il,S,2,1,50"})
            desk.Click("Button_LoadTestName_Click", saved)
            ' A five-field line is refused with this message.
            Assert.Contains("Data Length < 6 Error!", Assert.Single(desk.Messages))
        End Using
    End Sub

    ' This machine has no desktop opener, so Process.Start fails and the handler shows why.
    <Fact>
    Public Sub OpenFolderShowsWhatTheOpenerAnswers()
        Using desk As New Desk()
            desk.Click("OpenFolder_Click")
            Assert.Equal("Cannot find the specified file", Assert.Single(desk.Messages))
        End Using
    End Sub
End Class
