Imports System.IO
Partial Public Class SnP_Tool
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads a test-name file, checks that its first row has at least six fields, then validates
    ''' each row and copies the accepted ones into TestName_list and the grid before refreshing the
    ''' signal list.
    ''' </summary>
    Private Sub Button_LoadTestName_Click(sender As Object, e As EventArgs) Handles Button_LoadTestName.Click
        Dim filedialog As New OpenFileDialog
        filedialog.InitialDirectory = Directory.GetCurrentDirectory()
        filedialog.Filter = "Select Test Name file(*.txt; )|*.txt; "
        ' Cancelling the dialog returns at once and leaves the current file name, list and grid
        ' unchanged.
        If filedialog.ShowDialog() = DialogResult.OK Then filename_TestName = IO.Path.GetFullPath(filedialog.FileName) Else Return

        ' Starts empty and is filled by ImportTXT with one string per row; ImportTXT returns False
        ' when reading fails.
        Dim arraylist_data(-1) As String

        '-----------  Read the TestName Data from txt file  -----------
        If (File.Exists(filename_TestName)) Then
            If Not (ImportTXT_data.ImportTXT(filename_TestName, arraylist_data)) Then
                MsgBox("File _  " + filename_TestName + " _  read ERROR!")
                Return
            End If
        Else
            MsgBox("File _  " + filename_TestName + " _ not Exist!")
            Return
        End If

        Try 
           ' Only the first row is checked for field count. An empty file throws on index 0 and is
           ' reported by the Catch.
           Dim checklen As Int32 = arraylist_data(0).Split(CChar(separator)).Length
           If(checklen < 6) Then
               MsgBox(filename_TestName & " Data Length < 6 Error!")
               Return
           End If
        Catch ex As Exception
            MsgBox(filename_TestName & " Data Error!")
            Return
        End Try        

        ' Old rows are cleared only after the first-row check passes, so a rejected file keeps the
        ' previous table intact.
        TestName_list.Clear()
        DataGridView_TestName.Rows.Clear()
        ' Counts accepted rows and serves as the row index for both the grid and TestName_list.
        Dim acceptedRows As Integer = 0 

        '-----------  convert the Data to testname_list  --------- 
        For i As Integer = 0 To arraylist_data.Length - 1
            Try
                Dim parameter_OK As Boolean = False
                Dim Zref_OK As Boolean = False
                Dim ports_OK As Boolean = False
                Dim risetime_OK As Boolean = False

                '----------- Check if the parameter is one of AllTestParameters --------
                For j As Integer = 0 To AllTestParameters.Length - 1
                    ' The loop does not stop at the first match, but the result is the same: true
                    ' if any allowed name equals column 1, ignoring case.
                    if (arraylist_data(i).Split(CChar(separator))(1).ToUpper = AllTestParameters(j).ToUpper) then parameter_OK = True
                Next

                '------------  Check if the P1 and P2 columns are OK  ---------------
                if( (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "S") Or (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "Z")) Then
                   ' For S and Z rows, columns 2 and 3 must be whole numbers of at least 1. And
                   ' does not short-circuit, so all four conversions run, and any non-numeric text
                   ' throws into the Catch, which rejects the row.
                   Try
                      if( (CDbl(arraylist_data(i).Split(CChar(separator))(2)) >= 1) And (CDbl(arraylist_data(i).Split(CChar(separator))(2)) Mod 1 = 0) _
                      And (CDbl(arraylist_data(i).Split(CChar(separator))(3)) >= 1) And (CDbl(arraylist_data(i).Split(CChar(separator))(3)) Mod 1 = 0) ) Then
                        ports_OK = True 
                        ' Rebuilds the row with the two columns converted to Long text, so
                        ' "T1,S,2.0,1,5e9," becomes "T1,S,2,1,5e9,". Only columns 0 to 5 are kept,
                        ' so any extra fields are dropped.
                        arraylist_data(i) = arraylist_data(i).Split(CChar(separator))(0) + separator + arraylist_data(i).Split(CChar(separator))(1) + separator + _
                                            CType(CLng(arraylist_data(i).Split(CChar(separator))(2)),String) + separator + CType(CLng(arraylist_data(i).Split(CChar(separator))(3)),String) + separator + arraylist_data(i).Split(CChar(separator))(4) + separator + _
                                            arraylist_data(i).Split(CChar(separator))(5)
                      End if
                   Catch ex As Exception                   
                     ports_OK = False
                   End Try

                Elseif( (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "SSD") Or (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "SSC") Or _
                        (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "CMRR2") ) Then
                   ' SSD, SSC and CMRR2 rows need a positive number in column 2 and text in column
                   ' 3 that does not start with a digit. An empty column 3 makes First() throw,
                   ' which rejects the row.
                   Try  '----- check P1 and P2
                      if( (CDbl(arraylist_data(i).Split(CChar(separator))(2)) > 0) And ( "1234567890".IndexOf(arraylist_data(i).Split(CChar(separator))(3).First().ToString()) < 0 ) )Then
                        ports_OK = True
                      End if
                   Catch ex As Exception
                     ports_OK = False
                   End Try

                Elseif( (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "SDS") Or (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "SCS") Or _
                        (arraylist_data(i).Split(CChar(separator))(1).ToUpper = "CMRR1") ) Then                    
                   ' The mirror of the previous case: column 2 must not start with a digit, and
                   ' column 3 must be a positive number.
                   Try  '----- check P1 and P2
                      if( ( "1234567890".IndexOf(arraylist_data(i).Split(CChar(separator))(2).First().ToString()) < 0)And (CDbl(arraylist_data(i).Split(CChar(separator))(3)) > 0 ) )Then
                        ports_OK = True
                      End if
                   Catch ex As Exception
                     ports_OK = False
                   End Try

                Else  '--- other test name
                   ' For any other allowed name, neither column 2 nor column 3 may start with a
                   ' digit, and both must be non-empty.
                   Try  '----- check P1 and P2
                      if( ("1234567890".IndexOf(arraylist_data(i).Split(CChar(separator))(2).First().ToString()) < 0) And ("1234567890".IndexOf(arraylist_data(i).Split(CChar(separator))(3).First().ToString()) < 0))Then
                        ports_OK = True
                      End if
                   Catch ex As Exception
                     ports_OK = False
                   End Try

                End if

                Try  '----- check Zref (ohms)
                     ' Column 4 must parse as a positive number. Unlike columns 2 and 3 of S and Z
                     ' rows, its text is stored exactly as written.
                     if (CDbl(arraylist_data(i).Split(CChar(separator))(4)) > 0) Then Zref_OK = True  
                Catch ex As Exception
                     Zref_OK = False
                End Try

                '----- check the rise time (ps)
                If(arraylist_data(i).Split(CChar(separator))(1).First().ToString.ToUpper = "Z") Then 
                    ' Names whose first letter is Z, including plain "Z", need a positive number
                    ' in column 5, and all other names need column 5 to be empty. An empty column
                    ' 1 makes First() throw into the outer Catch, which aborts the whole load.
                    Try
                        if (CDbl(arraylist_data(i).Split(CChar(separator))(5)) > 0) Then risetime_OK= True
                    Catch ex2 As Exception
                        risetime_OK = False
                    End Try
                Else
                    if( arraylist_data(i).Split(CChar(separator))(5) = "" ) Then risetime_OK = True
                End if

                '--------  Import the Test Parameter to the TestName_list table -----------         
                If (parameter_OK And ports_OK And Zref_OK And risetime_OK) Then
                    ' The row is split again here, so for rows that were not rebuilt the stored
                    ' array keeps every field, but only the first six are shown or saved. The grid
                    ' is assumed to have at least six columns.
                    TestName_list.Add(arraylist_data(i).Split(CChar(separator)))
                    DataGridView_TestName.Rows.Insert(acceptedRows, 1)
                    For j As Integer = 0 To 5
                        DataGridView_TestName(j,acceptedRows).Value = TestName_list(acceptedRows)(j)
                    Next
                    acceptedRows = acceptedRows +1
                End If

            Catch ex As Exception
                ' Any exception that is not caught inside, such as a row with fewer than six
                ' fields, stops the import. Rows already accepted stay in the list and grid, and
                ' updateSignalList is skipped.
                MsgBox("Test Name Data Error!")
                Return
            End Try

        Next

        ' Runs only after every row was processed without an uncaught exception.
        updateSignalList()
    End Sub

    ''' <summary>
    ''' Writes each pair as "name,P,N" with a CRLF. The first row overwrites the file and later rows
    ''' are appended. An empty list writes nothing, and fields are joined with a comma rather than
    ''' with separator.
    ''' </summary>
    Private Sub Button_Save_DiffPair_Click(sender As Object, e As EventArgs) Handles Button_Save_DiffPair.Click
        Dim filedialog As New SaveFileDialog
        filedialog.InitialDirectory = Directory.GetCurrentDirectory()
        filedialog.Filter = "Select Differential Pair file(*.txt; )|*.txt; "
        ' Cancelling returns without writing anything.
        If filedialog.ShowDialog() = DialogResult.OK Then filename_DiffPair = IO.Path.GetFullPath(filedialog.FileName) Else Return

        For i As Integer = 0 To DiffPair_list.Count - 1
            If( i = 0 ) Then
                File.WriteAllText(filename_DiffPair, DiffPair_list(i)(0) + "," + DiffPair_list(i)(1) + "," + DiffPair_list(i)(2) + vbCrLf)
            Else
                File.AppendAllText(filename_DiffPair, DiffPair_list(i)(0) + "," + DiffPair_list(i)(1) + "," + DiffPair_list(i)(2) + vbCrLf)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads a pair file, keeps rows whose name does not start with a digit and whose two ports are
    ''' different whole numbers, then refills ComboBox_p with the unused ports and refreshes the
    ''' dependent lists.
    ''' </summary>
    Private Sub Button_Load_DiffPair_Click(sender As Object, e As EventArgs) Handles Button_Load_DiffPair.Click
        Dim filedialog As New OpenFileDialog
        filedialog.InitialDirectory = Directory.GetCurrentDirectory()
        filedialog.Filter = "Select Differential Pair file(*.txt; )|*.txt; "
        If filedialog.ShowDialog() = DialogResult.OK Then filename_DiffPair = IO.Path.GetFullPath(filedialog.FileName) Else Return
        Dim arraylist_data(-1) As String

        '-----------  Read the data from txt file  -----------
        If (File.Exists(filename_DiffPair)) Then
            If Not (ImportTXT_data.ImportTXT(filename_DiffPair, arraylist_data)) Then
                MsgBox("文件 _  " + filename_DiffPair + " _  读取错误！")
                Return
            End If
        Else
            MsgBox("文件 _  " + filename_DiffPair + " _  不存在！")
            Return
        End If

        Try 
           ' The first row must have at least three fields (name, P port, N port); an empty file
           ' lands in the Catch.
           Dim checklen As Int32 = arraylist_data(0).Split(CChar(separator)).Length
           If(checklen < 3) Then
               MsgBox(filename_DiffPair  + " Data Length < 3 Error!")
               Return
           End If
        Catch ex As Exception
            MsgBox(filename_DiffPair  + " Data Error!")
            Return
        End Try        

        ' Cleared only after the first-row check passes, so a rejected file keeps the previous
        ' pairs.
        DiffPair_list.Clear()
        DataGridView_DiffPair.Rows.Clear()
        Dim acceptedRows As Integer = 0 
        '-----------  convert the Data to DiffPair_list  --------- 
        For i As Integer = 0 To arraylist_data.Length - 1
            Dim number_OK As Boolean = False
            Dim name_OK As Boolean = False

            ' The pair name in column 0 must not start with a digit. An empty name makes First()
            ' throw into the outer Catch, which aborts the load.
            Try
                '------  Check if the pair name does not start with a digit ---------

                If( "1234567890".IndexOf(arraylist_data(i).Split(CChar(separator))(0).First().ToString()) < 0 ) Then name_OK = True

                ' Both ports must be whole numbers of at least 1. The row is then rebuilt with
                ' Long text, so "D1,3.0,4" becomes "D1,3,4" and any columns after the third are
                ' dropped.
                Try
                     '---- check positive integer for Port numbers
                     if ( (CDbl(arraylist_data(i).Split(CChar(separator))(1)) >= 1) And (CDbl(arraylist_data(i).Split(CChar(separator))(1)) Mod 1 = 0)  And _
                          (CDbl(arraylist_data(i).Split(CChar(separator))(2)) >= 1) And (CDbl(arraylist_data(i).Split(CChar(separator))(2)) Mod 1 = 0) )  Then
                         number_OK = True 
                         arraylist_data(i) = arraylist_data(i).Split(CChar(separator))(0) + separator + CType(CLng(arraylist_data(i).Split(CChar(separator))(1)),String) + separator + _
                                             CType(CLng(arraylist_data(i).Split(CChar(separator))(2)),String)
                     End if
                Catch ex As Exception
                     number_OK = False
                End Try

                '---  Check if port P equal to port N 
                If(arraylist_data(i).Split(CChar(separator))(1) = arraylist_data(i).Split(CChar(separator))(2)) Then number_OK = False

                ' The equal-port check above compares the rebuilt text, so "3" and "3.0" count as
                ' the same port and reject the row.
                If(name_OK And number_OK) Then
                   '--------  Import the pair to DiffPair_list and its grid -----------
                   DiffPair_list.Add(arraylist_data(i).Split(CChar(separator)))
                   DataGridView_DiffPair.Rows.Insert(acceptedRows, 1)
                    For j As Integer = 0 To 2
                        DataGridView_DiffPair(j,acceptedRows).Value = DiffPair_list(acceptedRows)(j)
                    Next 
                    acceptedRows = acceptedRows +1
                End If

            Catch ex As Exception
                ' An uncaught error stops the load before the combo boxes and dependent lists are
                ' refreshed, leaving the pairs accepted so far in place.
                MsgBox("Test Parameter Data Error!")
                Return
            End Try
        Next

        ' Both combo boxes are emptied, but only ComboBox_p is refilled here.
        ComboBox_p.Items.Clear()
        ComboBox_n.Items.Clear()
        ComboBox_p.Text = ""
        ComboBox_n.Text = ""
        For i As Integer = 1 To NumberOfPorts
            Dim PortUsed As Boolean = False
            For n As Integer = 0 To DiffPair_list.Count - 1
                ' Compares numeric values, so a port counts as used whether it appears as P or N
                ' in any pair. For example, with 4 ports and the pair (1,2), only 3 and 4 are
                ' offered.
                If( (CDbl(DiffPair_list(n)(1)) = i) Or (CDbl(DiffPair_list(n)(2)) = i) ) Then PortUsed = True
            Next
            If(PortUsed = False) Then ComboBox_p.Items.Add(i)
        Next

        ' Called only after the pair list and port choices are rebuilt.
        If TestParameter_Selected.SelectedIndex > -1 Then TestParameter_Selected_SelectedIndexChanged(sender, e) Else updateTestPairList()
        updateSignalList()
    End Sub

    ''' <summary>
    ''' Writes the first six fields of each test-name row joined by commas, overwriting the file
    ''' with the first row and appending the rest; extra stored fields are not written.
    ''' </summary>
    Private Sub Button_SaveTestName_Click(sender As Object, e As EventArgs) Handles Button_SaveTestName.Click
        Dim filedialog As New SaveFileDialog
        filedialog.InitialDirectory = Directory.GetCurrentDirectory()
        filedialog.Filter = "Select Test Name file(*.txt; )|*.txt; "
        If filedialog.ShowDialog() = DialogResult.OK Then filename_TestName = IO.Path.GetFullPath(filedialog.FileName) Else Return

        For i As Integer = 0 To TestName_list.Count - 1
            If( i = 0 ) Then
                File.WriteAllText(filename_TestName, TestName_list(i)(0) + "," + TestName_list(i)(1) + "," + TestName_list(i)(2) + "," + TestName_list(i)(3) + "," + TestName_list(i)(4) + "," + TestName_list(i)(5) + vbCrLf)
            Else
                File.AppendAllText(filename_TestName, TestName_list(i)(0) + "," + TestName_list(i)(1) + "," + TestName_list(i)(2) + "," + TestName_list(i)(3) + "," + TestName_list(i)(4) + "," + TestName_list(i)(5) + vbCrLf)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets Chart1 to an empty linear chart with a blank title, bold 12-point axis fonts,
    ''' light-green minor grids and empty axis titles. ChartAreas(0) must already exist.
    ''' </summary>
    Sub SetUpBasicCharts()
        For i = 0 To Chart1.Series.Count - 1 Step 1
            Chart1.Series(i).Points.Clear()
        Next

        For i = 0 To Chart1.Series.Count - 1 Step 1
            ' The loop bound is evaluated once at the start, so this runs once per original series
            ' and removes all of them, taking the last one each time.
            Chart1.Series.RemoveAt(Chart1.Series.Count - 1)
        Next

        ' The chart is hidden while it is reconfigured and shown again at the end.
        Chart1.Visible = False
        Chart1.Titles.Clear()
        ' Adds a title containing a single space so that Titles(0) exists and can be styled here
        ' and given text later.
        Chart1.Titles.Add(" ")
        Chart1.Titles(0).Font = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)

        '----------  Modification for all Charts -------------
        Chart1.ChartAreas(0).IsSameFontSizeForAllAxes = True
        ' -----Set up X-Y Axis text format------
        Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        ' ----- Linear Axis  ------
        Chart1.ChartAreas(0).AxisX.IsLogarithmic = False
        Chart1.ChartAreas(0).AxisY.IsLogarithmic = False
        ' ----- Set up minor grid -------
        Chart1.ChartAreas(0).AxisX.MinorGrid.Enabled = True
        Chart1.ChartAreas(0).AxisX.MinorGrid.LineColor = Color.LightGreen
        Chart1.ChartAreas(0).AxisY.MinorGrid.Enabled = True
        Chart1.ChartAreas(0).AxisY.MinorGrid.LineColor = Color.LightGreen
        ' ----- Set up Axis Title ------------
        Chart1.ChartAreas(0).AxisX.Title = ""
        Chart1.ChartAreas(0).AxisY.Title = ""

        Chart1.Visible = True
    End Sub

    '--------  when a cell is double-clicked, find its name and plot the chart  ----------
    Private Sub DataGridView_TestName_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_TestName.CellDoubleClick
        ' Finds the first grid row that has any selected cell, uses its index to look up
        ' TestName_list, and plots when the test name is non-empty.
        Dim anycellselected As Boolean = False

        Dim i As Int32 = 0
        ' A grid row whose index is at or beyond TestName_list.Count only clears the prompt.
        For i = 0 To DataGridView_TestName.Rows.Count -1
            For n As Int32 = 0 To DataGridView_TestName.Columns.Count -1
                If( DataGridView_TestName.Rows.Item(i).Cells(n).Selected)  Then
                    anycellselected = True
                    ' Leaves only the cell loop; the row loop then sees the flag and stops as
                    ' well.
                    exit for
                End If
            Next

            If(anycellselected) Then 
               TestName_row_selected = i    '-- get selected row index
               If (TestName_list.Count > i) Then   '-- get selected Test Name from TestName_list
                  Prompt_Main.Text = "Test Name: " + TestName_list(i)(0) + " is selected." 
                  TestName_selected = TestName_list(i)(0)
                  ' MeasureAndShowChart runs only for a row that has a non-empty name in column 0.
                  If(TestName_selected<>"") Then MeasureAndShowChart()
               Else
                  Prompt_Main.Text = ""
               End if
               exit for
            End If

        Next
        ' Processes pending messages so that the prompt text and the chart repaint before the
        ' handler returns.
        Application.DoEvents()  '--- wait to update 
    End Sub

End Class
