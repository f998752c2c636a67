Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.IO.Ports

#Disable Warning BC42105, BC42106, BC42016, BC42017, BC42018

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SnP_Tool
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The path is built from the process's current working directory rather than the executable's
    ''' folder, so the CSV is looked up wherever the tool was started from.
    ''' </summary>
    Dim filename_Test_Parameter_List As String = Directory.GetCurrentDirectory() & "\Test_Parameter_List.csv"
    Private Test_Parameter_List As String()
    Dim separator As String = ","
    ''' <summary>
    ''' Nine matches the column indexes 0 through 8 declared below (Name_Sparameter to Z_RistTime).
    ''' </summary>
    Dim Test_Parameter_properties As Integer = 9
    ''' <summary>
    ''' DiffPair.txt and TestName.txt are resolved against the current working directory, the same
    ''' as the parameter list.
    ''' </summary>
    Private filename_DiffPair As String = Directory.GetCurrentDirectory() & "\DiffPair.txt"
    Private filename_TestName As String = Directory.GetCurrentDirectory() & "\TestName.txt"
    Private SnPWFC As New WaveformCollection
    Dim Z0 As Double
    Dim Zref As Double
    Dim Frequency As Double()
    Dim SnP_Filename As String
    Dim TDTskew As Double
    ''' <summary>
    ''' These integers are fixed column positions within one test-parameter row, from the parameter
    ''' name at 0 to the rise time at 8; reordering them changes which field each position is read
    ''' from.
    ''' </summary>
    Dim Name_Sparameter As Integer = 0
    Dim LogicPort_Sm As Integer = 1
    Dim LogicPort_Sn As Integer = 2
    Dim LogicPort_SDD_P1_P As Integer = 3
    Dim LogicPort_SDD_P1_N As Integer = 4
    Dim LogicPort_SDD_P2_P As Integer = 5
    Dim LogicPort_SDD_P2_N As Integer = 6
    Dim Z_TransferredImpedance As Integer = 7
    Dim Z_RistTime As Integer = 8
    Dim Mode_SingleEnd As Boolean = False

    Dim TestParameters As String()
    Dim S_ As String()
    Dim SSD_ As String()
    Dim SSC_ As String()
    Dim SDS_ As String()
    Dim SCS_ As String()
    Dim CMRR1_ As String()
    Dim CMRR2_ As String()
    Dim SDD_ As String()
    Dim SCD_ As String()
    Dim SDC_ As String()
    Dim SCC_ As String()
    Dim CMRR_ As String()
    Dim NumberOfPorts As Integer
    ''' <summary>
    ''' These strings are the test-parameter names the form works with, from plain S and mixed-mode
    ''' SDD/SCD/SDC/SCC through impedance and CMRR variants.
    ''' </summary>
    Dim AllTestParameters As String() = {"S", "SDD", "SCD", "SCD21-SDD21", "SDC", "SCC", "Z", "ZDD", "ZCC", "CMRR", "SSD", "SSC", "SDS", "SCS", "CMRR1", "CMRR2"}
    Dim Signal() As String
    Dim Signal_list As New List(Of String())
    Dim DiffPair_list As New List(Of String())
    Dim DiffPair_row_selected As Integer = -1
    Dim TestName_list As New List(Of String())
    ''' <summary>
    ''' -1 together with an empty name stands for no test row currently selected.
    ''' </summary>
    Dim TestName_row_selected As Integer = -1
    Dim TestName_selected As String = ""
    Dim Chart_X As New System.Windows.Forms.DataVisualization.Charting.Chart

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TakeMeasurement As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents datapath As System.Windows.Forms.Label
    Friend WithEvents Prompt_Main As System.Windows.Forms.Label
    Friend WithEvents Export_RIdB As System.Windows.Forms.CheckBox
    Friend WithEvents ExportData As System.Windows.Forms.CheckBox
    Friend WithEvents Load_SnP As System.Windows.Forms.Button
    Friend WithEvents ZoomPan As System.Windows.Forms.Timer
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OpenFolder As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents box_NumberOfPoints As System.Windows.Forms.TextBox
    Friend WithEvents box_StopFreq As System.Windows.Forms.TextBox
    Friend WithEvents box_StartFreq As System.Windows.Forms.TextBox
    Friend WithEvents box_NumberOfPorts As System.Windows.Forms.TextBox
    Friend WithEvents box_Z0 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBox_PairName As System.Windows.Forms.TextBox
    Friend WithEvents Button_Add_DiffPair As System.Windows.Forms.Button
    Friend WithEvents ComboBox_p As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox_n As System.Windows.Forms.ComboBox
    Friend WithEvents DataGridView_DiffPair As System.Windows.Forms.DataGridView
    Friend WithEvents Button_Remove_DiffPair As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RiseTime_Setting As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_RemoveTestName As System.Windows.Forms.Button
    Friend WithEvents DataGridView_TestName As System.Windows.Forms.DataGridView
    Friend WithEvents TextBox_TestName As System.Windows.Forms.TextBox
    Friend WithEvents Prompt_Test_Parameter As System.Windows.Forms.Label
    Friend WithEvents TestParameter_Selected As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox_P1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox_P2 As System.Windows.Forms.ComboBox
    Friend WithEvents Button_AddTestName As System.Windows.Forms.Button
    Friend WithEvents Button_Save_DiffPair As System.Windows.Forms.Button
    Friend WithEvents Button_Load_DiffPair As System.Windows.Forms.Button
    Friend WithEvents Button_SaveTestName As System.Windows.Forms.Button
    Friend WithEvents Button_LoadTestName As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents Z_Setting As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_Clear1Series As System.Windows.Forms.Button
    Friend WithEvents Button_ClearAllSeries As System.Windows.Forms.Button
    Friend WithEvents Button_SaveFigure As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnA1 As System.Windows.Forms.DataGridViewTextBoxColumn

#Region "Form Load Event"

    ''' <summary>
    ''' The constructor builds the controls, sizes and places the window, and then shows it itself.
    ''' </summary>
    Sub New()
        InitializeComponent()

        ' Resize the form before it is shown.
        Me.Width = 1600
        Me.Height = 700

        ' CenterToScreen uses the 1600x700 size, but the location is recomputed below after the
        ' height is clamped, so the explicit Location is what takes effect.
        Me.CenterToScreen()
        Dim ScreenWidth As Integer = Screen.PrimaryScreen.WorkingArea.Width
        Dim ScreenHeight As Integer = Screen.PrimaryScreen.WorkingArea.Height
        ' The height becomes the smaller of the working-area height and 700, e.g. 1040 gives 700
        ' and 600 gives 600.
        Me.Height = ScreenHeight
        If ScreenHeight > 700 Then Me.Height = 700
        ' The form is centred on the primary screen's working area, e.g. a width of 1920 gives
        ' xpos = (1920 - 1600) / 2 = 160.
        Dim xpos As Integer = CInt((ScreenWidth - Me.Width) / 2)
        Dim ypos As Integer = CInt((ScreenHeight - Me.Height) / 2)
        Me.Location = New System.Drawing.Point(xpos, ypos)


        ' Showing the form raises its Load event, so Form_Load, the license check and the grid and
        ' chart setup all run before New returns; the DoEvents calls let pending paint messages be
        ' processed.
        Me.Show()
        Application.DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Form_Load derives a key from the processor IDs, compares it with the first line of
    ''' License.config, and enables the load and measurement buttons only on an exact match.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Both buttons start disabled, so any path that does not reach the match branch leaves
        ' them locked.
        Load_SnP.Enabled = False
        TakeMeasurement.Enabled = False

        Dim Host As String = "." ' or computer name, or something.

        'gets the ProcessorId 
        Dim objWMIService As Object = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & Host & "\root\cimv2")
        ' The WMI query is late-bound through Object, so ExecQuery and ProcessorId are resolved at
        ' run time.
        Dim objItems As Object = objWMIService.ExecQuery("Select * from Win32_Processor")
        Dim item As Object
        Dim OriginKey_ As String = ""
        For Each item In objItems
            ' Each processor's ID is appended after ", ", e.g. two processors A and B build ", A,
            ' B".
            OriginKey_ = OriginKey_ & ", " & item.ProcessorId()
        Next item
        ' Substring(2) drops the leading ", " to give "A, B"; with no processors the string stays
        ' empty.
        If OriginKey_.Length > 0 Then OriginKey_ = OriginKey_.Substring(2)

        Dim StrPassword As Object = "#LICENSE_PASSWORD_PLACEHOLDER"

        ' The processor IDs concatenated with the password string are encrypted, with the same
        ' password string used as the key.
        Dim StrEncrypted As String = Encryption.Encrypt(OriginKey_ & StrPassword, CStr(StrPassword)) 'output is encrypted passord using the key
        ' The last two characters of the encrypted text are dropped.
        StrEncrypted = StrEncrypted.Remove(StrEncrypted.Length - 2)
        ' The removals chain, so the second index is counted in the already-shortened string: from
        ' "ABCDEFGHIJKL", removing index 3 gives "ABCEFGHIJKL", and removing index 9 then drops
        ' "K". The trimmed text needs at least ten characters, or Remove throws.
        StrEncrypted = StrEncrypted.Remove(3, 1).Remove(9, 1)

        ' License.config is also read from the current working directory.
        Dim filename_license As String = Directory.GetCurrentDirectory() & "\License.config"
        If File.Exists(filename_license) Then
            Dim License() As String
            ' If ImportTXT reports failure, nothing is written and the buttons stay disabled, but
            ' the grid and chart setup below still run.
            If ImportTXT_data.ImportTXT(filename_license, License) Then
                If License.Length > 0 Then
                    Dim key As String = License(0).Trim
                    ' Only the first line counts, trimmed of surrounding whitespace, and it must
                    ' equal the derived key exactly, including case.
                    If StrEncrypted = key Then
                        Load_SnP.Enabled = True
                        TakeMeasurement.Enabled = True

                        Prompt_Main.Text = "Welcome to the SnP Tool! please load SnP file first."
                        Prompt_Main.ForeColor = System.Drawing.Color.Blue
                    Else
                        ' On a mismatch, the file is overwritten with the plain processor-ID
                        ' string and the handler returns early, so the grids and charts are never
                        ' set up.
                        System.IO.File.WriteAllText(filename_license, OriginKey_)
                        Prompt_Main.Text = "License Error!"
                        Prompt_Main.ForeColor = System.Drawing.Color.DarkOrange
                        Application.DoEvents()
                        Exit Sub
                    End If
                Else
                    ' An empty license file is replaced with the processor-ID string, and setup
                    ' then continues with the buttons disabled.
                    System.IO.File.WriteAllText(filename_license, OriginKey_)
                End If
            End If
        Else
            ' A missing license file is created holding the processor-ID string, and the form
            ' continues to load with the buttons locked.
            System.IO.File.WriteAllText(filename_license, OriginKey_)
        End If

        ' The grids are set up on every path except the mismatch exit above.
        setupDataGrid_DiffPair()
        setupDataGrid_TestName()

        ' TakeMeasurement is disabled again whatever the license outcome, so after a match only
        ' Load_SnP is left enabled at this point.
        TakeMeasurement.Enabled = False


        ' Chart setup runs last, after the license check and the grid setup.
        SetUpBasicCharts()
    End Sub

#End Region

End Class

#Enable Warning BC42105, BC42106, BC42016, BC42017, BC42018
