Partial Class SnP_Tool
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend2 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SnP_Tool))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.box_Z0 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.box_NumberOfPoints = New System.Windows.Forms.TextBox()
        Me.box_StopFreq = New System.Windows.Forms.TextBox()
        Me.Load_SnP = New System.Windows.Forms.Button()
        Me.box_StartFreq = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TakeMeasurement = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.datapath = New System.Windows.Forms.Label()
        Me.Prompt_Main = New System.Windows.Forms.Label()
        Me.box_NumberOfPorts = New System.Windows.Forms.TextBox()
        Me.Export_RIdB = New System.Windows.Forms.CheckBox()
        Me.ExportData = New System.Windows.Forms.CheckBox()
        Me.OpenFolder = New System.Windows.Forms.Button()
        Me.Button_Clear1Series = New System.Windows.Forms.Button()
        Me.Button_ClearAllSeries = New System.Windows.Forms.Button()
        Me.Button_SaveFigure = New System.Windows.Forms.Button()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Z_Setting = New System.Windows.Forms.NumericUpDown()
        Me.Button_SaveTestName = New System.Windows.Forms.Button()
        Me.RiseTime_Setting = New System.Windows.Forms.NumericUpDown()
        Me.Button_RemoveTestName = New System.Windows.Forms.Button()
        Me.DataGridView_TestName = New System.Windows.Forms.DataGridView()
        Me.TextBox_TestName = New System.Windows.Forms.TextBox()
        Me.Prompt_Test_Parameter = New System.Windows.Forms.Label()
        Me.TestParameter_Selected = New System.Windows.Forms.ComboBox()
        Me.ComboBox_P1 = New System.Windows.Forms.ComboBox()
        Me.Button_LoadTestName = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ComboBox_P2 = New System.Windows.Forms.ComboBox()
        Me.Button_AddTestName = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button_Save_DiffPair = New System.Windows.Forms.Button()
        Me.DataGridView_DiffPair = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBox_PairName = New System.Windows.Forms.TextBox()
        Me.Button_Add_DiffPair = New System.Windows.Forms.Button()
        Me.ComboBox_p = New System.Windows.Forms.ComboBox()
        Me.ComboBox_n = New System.Windows.Forms.ComboBox()
        Me.Button_Remove_DiffPair = New System.Windows.Forms.Button()
        Me.Button_Load_DiffPair = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ZoomPan = New System.Windows.Forms.Timer(Me.components)
        Me.ColumnA1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnA2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnA3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnA4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnA9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnA10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.Z_Setting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RiseTime_Setting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_TestName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel8.SuspendLayout()
        CType(Me.DataGridView_DiffPair, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AllowDrop = True
        Me.TableLayoutPanel1.AutoScroll = True
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Chart1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel7, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel8, 2, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(6)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(2884, 1404)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'Chart1
        '
        ChartArea2.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea2)
        Me.TableLayoutPanel1.SetColumnSpan(Me.Chart1, 2)
        Me.Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Legend2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Legend2.IsTextAutoFit = False
        Legend2.Name = "Legend1"
        Legend2.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chart1.Legends.Add(Legend2)
        Me.Chart1.Location = New System.Drawing.Point(6, 6)
        Me.Chart1.Margin = New System.Windows.Forms.Padding(6)
        Me.Chart1.Name = "Chart1"
        Series2.ChartArea = "ChartArea1"
        Series2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Series2.Legend = "Legend1"
        Series2.Name = "Series1"
        Me.Chart1.Series.Add(Series2)
        Me.Chart1.Size = New System.Drawing.Size(1140, 970)
        Me.Chart1.TabIndex = 317
        Me.Chart1.Text = "Chart1"
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 6
        Me.TableLayoutPanel1.SetColumnSpan(Me.TableLayoutPanel7, 2)
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 23.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.box_Z0, 1, 6)
        Me.TableLayoutPanel7.Controls.Add(Me.Label7, 0, 6)
        Me.TableLayoutPanel7.Controls.Add(Me.box_NumberOfPoints, 1, 5)
        Me.TableLayoutPanel7.Controls.Add(Me.box_StopFreq, 1, 4)
        Me.TableLayoutPanel7.Controls.Add(Me.Load_SnP, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.box_StartFreq, 1, 3)
        Me.TableLayoutPanel7.Controls.Add(Me.Label6, 0, 5)
        Me.TableLayoutPanel7.Controls.Add(Me.TakeMeasurement, 3, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel7.Controls.Add(Me.Label4, 0, 3)
        Me.TableLayoutPanel7.Controls.Add(Me.Label2, 0, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.datapath, 0, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.Prompt_Main, 0, 8)
        Me.TableLayoutPanel7.Controls.Add(Me.box_NumberOfPorts, 1, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.Export_RIdB, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.ExportData, 4, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.OpenFolder, 4, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.Button_Clear1Series, 3, 5)
        Me.TableLayoutPanel7.Controls.Add(Me.Button_ClearAllSeries, 4, 5)
        Me.TableLayoutPanel7.Controls.Add(Me.Button_SaveFigure, 3, 2)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(6, 988)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(6)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 9
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(1140, 410)
        Me.TableLayoutPanel7.TabIndex = 21
        '
        'box_Z0
        '
        Me.box_Z0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.box_Z0.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.box_Z0.Location = New System.Drawing.Point(263, 297)
        Me.box_Z0.Margin = New System.Windows.Forms.Padding(6)
        Me.box_Z0.Name = "box_Z0"
        Me.box_Z0.ShortcutsEnabled = False
        Me.box_Z0.Size = New System.Drawing.Size(212, 41)
        Me.box_Z0.TabIndex = 55
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 291)
        Me.Label7.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(245, 45)
        Me.Label7.TabIndex = 54
        Me.Label7.Text = "Z0"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'box_NumberOfPoints
        '
        Me.box_NumberOfPoints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.box_NumberOfPoints.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.box_NumberOfPoints.Location = New System.Drawing.Point(263, 252)
        Me.box_NumberOfPoints.Margin = New System.Windows.Forms.Padding(6)
        Me.box_NumberOfPoints.Name = "box_NumberOfPoints"
        Me.box_NumberOfPoints.Size = New System.Drawing.Size(212, 41)
        Me.box_NumberOfPoints.TabIndex = 53
        '
        'box_StopFreq
        '
        Me.box_StopFreq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.box_StopFreq.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.box_StopFreq.Location = New System.Drawing.Point(263, 207)
        Me.box_StopFreq.Margin = New System.Windows.Forms.Padding(6)
        Me.box_StopFreq.Name = "box_StopFreq"
        Me.box_StopFreq.Size = New System.Drawing.Size(212, 41)
        Me.box_StopFreq.TabIndex = 52
        '
        'Load_SnP
        '
        Me.Load_SnP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Load_SnP.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Load_SnP.ForeColor = System.Drawing.Color.Blue
        Me.Load_SnP.Location = New System.Drawing.Point(6, 6)
        Me.Load_SnP.Margin = New System.Windows.Forms.Padding(6)
        Me.Load_SnP.Name = "Load_SnP"
        Me.Load_SnP.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Load_SnP.Size = New System.Drawing.Size(245, 63)
        Me.Load_SnP.TabIndex = 10
        Me.Load_SnP.Text = "Load SnP file"
        Me.Load_SnP.UseVisualStyleBackColor = True
        '
        'box_StartFreq
        '
        Me.box_StartFreq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.box_StartFreq.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.box_StartFreq.Location = New System.Drawing.Point(263, 162)
        Me.box_StartFreq.Margin = New System.Windows.Forms.Padding(6)
        Me.box_StartFreq.Name = "box_StartFreq"
        Me.box_StartFreq.Size = New System.Drawing.Size(212, 41)
        Me.box_StartFreq.TabIndex = 51
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 246)
        Me.Label6.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(245, 45)
        Me.Label6.TabIndex = 49
        Me.Label6.Text = "Number of Points"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TakeMeasurement
        '
        Me.TakeMeasurement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TakeMeasurement.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TakeMeasurement.ForeColor = System.Drawing.Color.Blue
        Me.TakeMeasurement.Location = New System.Drawing.Point(507, 6)
        Me.TakeMeasurement.Margin = New System.Windows.Forms.Padding(6)
        Me.TakeMeasurement.Name = "TakeMeasurement"
        Me.TakeMeasurement.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TakeMeasurement.Size = New System.Drawing.Size(357, 63)
        Me.TakeMeasurement.TabIndex = 5
        Me.TakeMeasurement.Text = "Take Measurement"
        Me.TakeMeasurement.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 201)
        Me.Label5.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(245, 45)
        Me.Label5.TabIndex = 48
        Me.Label5.Text = "Stop Frequency"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 156)
        Me.Label4.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(245, 45)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "Start Frequency"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 111)
        Me.Label2.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(245, 45)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Number Of Ports"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'datapath
        '
        Me.datapath.AutoSize = True
        Me.datapath.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.TableLayoutPanel7.SetColumnSpan(Me.datapath, 6)
        Me.datapath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.datapath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.datapath.ForeColor = System.Drawing.SystemColors.Highlight
        Me.datapath.Location = New System.Drawing.Point(6, 75)
        Me.datapath.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.datapath.Name = "datapath"
        Me.datapath.Size = New System.Drawing.Size(1128, 36)
        Me.datapath.TabIndex = 10
        Me.datapath.Text = "SnPfile"
        Me.datapath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Prompt_Main
        '
        Me.Prompt_Main.AutoSize = True
        Me.Prompt_Main.BackColor = System.Drawing.SystemColors.Info
        Me.TableLayoutPanel7.SetColumnSpan(Me.Prompt_Main, 6)
        Me.Prompt_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Prompt_Main.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Prompt_Main.ForeColor = System.Drawing.Color.Blue
        Me.Prompt_Main.Location = New System.Drawing.Point(6, 372)
        Me.Prompt_Main.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Prompt_Main.Name = "Prompt_Main"
        Me.Prompt_Main.Size = New System.Drawing.Size(1128, 38)
        Me.Prompt_Main.TabIndex = 11
        Me.Prompt_Main.Text = "prompt"
        Me.Prompt_Main.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'box_NumberOfPorts
        '
        Me.box_NumberOfPorts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.box_NumberOfPorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.box_NumberOfPorts.Location = New System.Drawing.Point(263, 117)
        Me.box_NumberOfPorts.Margin = New System.Windows.Forms.Padding(6)
        Me.box_NumberOfPorts.Name = "box_NumberOfPorts"
        Me.box_NumberOfPorts.Size = New System.Drawing.Size(212, 41)
        Me.box_NumberOfPorts.TabIndex = 50
        '
        'Export_RIdB
        '
        Me.Export_RIdB.AutoSize = True
        Me.Export_RIdB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Export_RIdB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Export_RIdB.ForeColor = System.Drawing.Color.DarkRed
        Me.Export_RIdB.Location = New System.Drawing.Point(263, 6)
        Me.Export_RIdB.Margin = New System.Windows.Forms.Padding(6)
        Me.Export_RIdB.Name = "Export_RIdB"
        Me.Export_RIdB.Size = New System.Drawing.Size(212, 63)
        Me.Export_RIdB.TabIndex = 23
        Me.Export_RIdB.Text = "Export SnP Data"
        Me.Export_RIdB.UseVisualStyleBackColor = True
        '
        'ExportData
        '
        Me.ExportData.AutoSize = True
        Me.TableLayoutPanel7.SetColumnSpan(Me.ExportData, 2)
        Me.ExportData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExportData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportData.ForeColor = System.Drawing.Color.DarkRed
        Me.ExportData.Location = New System.Drawing.Point(876, 6)
        Me.ExportData.Margin = New System.Windows.Forms.Padding(6)
        Me.ExportData.Name = "ExportData"
        Me.ExportData.Size = New System.Drawing.Size(258, 63)
        Me.ExportData.TabIndex = 24
        Me.ExportData.Text = "Export Measurement Data"
        Me.ExportData.UseVisualStyleBackColor = True
        '
        'OpenFolder
        '
        Me.TableLayoutPanel7.SetColumnSpan(Me.OpenFolder, 2)
        Me.OpenFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OpenFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenFolder.Location = New System.Drawing.Point(876, 117)
        Me.OpenFolder.Margin = New System.Windows.Forms.Padding(6)
        Me.OpenFolder.Name = "OpenFolder"
        Me.OpenFolder.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TableLayoutPanel7.SetRowSpan(Me.OpenFolder, 2)
        Me.OpenFolder.Size = New System.Drawing.Size(258, 78)
        Me.OpenFolder.TabIndex = 18
        Me.OpenFolder.Text = "Open Folder"
        Me.OpenFolder.UseVisualStyleBackColor = True
        '
        'Button_Clear1Series
        '
        Me.Button_Clear1Series.BackColor = System.Drawing.Color.Orange
        Me.Button_Clear1Series.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_Clear1Series.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_Clear1Series.Location = New System.Drawing.Point(507, 252)
        Me.Button_Clear1Series.Margin = New System.Windows.Forms.Padding(6)
        Me.Button_Clear1Series.Name = "Button_Clear1Series"
        Me.Button_Clear1Series.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TableLayoutPanel7.SetRowSpan(Me.Button_Clear1Series, 2)
        Me.Button_Clear1Series.Size = New System.Drawing.Size(357, 78)
        Me.Button_Clear1Series.TabIndex = 18
        Me.Button_Clear1Series.Text = "Delete 1 Series"
        Me.Button_Clear1Series.UseVisualStyleBackColor = False
        '
        'Button_ClearAllSeries
        '
        Me.Button_ClearAllSeries.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.TableLayoutPanel7.SetColumnSpan(Me.Button_ClearAllSeries, 2)
        Me.Button_ClearAllSeries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_ClearAllSeries.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_ClearAllSeries.Location = New System.Drawing.Point(876, 252)
        Me.Button_ClearAllSeries.Margin = New System.Windows.Forms.Padding(6)
        Me.Button_ClearAllSeries.Name = "Button_ClearAllSeries"
        Me.Button_ClearAllSeries.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TableLayoutPanel7.SetRowSpan(Me.Button_ClearAllSeries, 2)
        Me.Button_ClearAllSeries.Size = New System.Drawing.Size(258, 78)
        Me.Button_ClearAllSeries.TabIndex = 18
        Me.Button_ClearAllSeries.Text = "Delete All Series"
        Me.Button_ClearAllSeries.UseVisualStyleBackColor = False
        '
        'Button_SaveFigure
        '
        Me.Button_SaveFigure.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_SaveFigure.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_SaveFigure.Location = New System.Drawing.Point(507, 117)
        Me.Button_SaveFigure.Margin = New System.Windows.Forms.Padding(6)
        Me.Button_SaveFigure.Name = "Button_SaveFigure"
        Me.Button_SaveFigure.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TableLayoutPanel7.SetRowSpan(Me.Button_SaveFigure, 2)
        Me.Button_SaveFigure.Size = New System.Drawing.Size(357, 78)
        Me.Button_SaveFigure.TabIndex = 56
        Me.Button_SaveFigure.Text = "Save Figure"
        Me.Button_SaveFigure.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 7
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Z_Setting, 4, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Button_SaveTestName, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.RiseTime_Setting, 5, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Button_RemoveTestName, 6, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.DataGridView_TestName, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.TextBox_TestName, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Prompt_Test_Parameter, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.TestParameter_Selected, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboBox_P1, 2, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Button_LoadTestName, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label12, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.ComboBox_P2, 3, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Button_AddTestName, 6, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Label13, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label14, 2, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label15, 3, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label16, 4, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label17, 5, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(1792, 6)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(6)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 5
        Me.TableLayoutPanel1.SetRowSpan(Me.TableLayoutPanel3, 2)
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 62.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(1086, 1392)
        Me.TableLayoutPanel3.TabIndex = 24
        '
        'Z_Setting
        '
        Me.Z_Setting.DecimalPlaces = 1
        Me.Z_Setting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Z_Setting.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Z_Setting.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.Z_Setting.Location = New System.Drawing.Point(742, 98)
        Me.Z_Setting.Margin = New System.Windows.Forms.Padding(6)
        Me.Z_Setting.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.Z_Setting.Name = "Z_Setting"
        Me.Z_Setting.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Z_Setting.Size = New System.Drawing.Size(96, 37)
        Me.Z_Setting.TabIndex = 296
        Me.Z_Setting.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Z_Setting.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'Button_SaveTestName
        '
        Me.Button_SaveTestName.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_SaveTestName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_SaveTestName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_SaveTestName.ForeColor = System.Drawing.Color.Blue
        Me.Button_SaveTestName.Location = New System.Drawing.Point(8, 160)
        Me.Button_SaveTestName.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_SaveTestName.Name = "Button_SaveTestName"
        Me.Button_SaveTestName.Size = New System.Drawing.Size(201, 46)
        Me.Button_SaveTestName.TabIndex = 279
        Me.Button_SaveTestName.Text = "Save"
        Me.Button_SaveTestName.UseVisualStyleBackColor = False
        '
        'RiseTime_Setting
        '
        Me.RiseTime_Setting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RiseTime_Setting.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RiseTime_Setting.Location = New System.Drawing.Point(850, 98)
        Me.RiseTime_Setting.Margin = New System.Windows.Forms.Padding(6)
        Me.RiseTime_Setting.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.RiseTime_Setting.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.RiseTime_Setting.Name = "RiseTime_Setting"
        Me.RiseTime_Setting.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RiseTime_Setting.Size = New System.Drawing.Size(96, 37)
        Me.RiseTime_Setting.TabIndex = 295
        Me.RiseTime_Setting.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.RiseTime_Setting.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'Button_RemoveTestName
        '
        Me.Button_RemoveTestName.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_RemoveTestName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_RemoveTestName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_RemoveTestName.ForeColor = System.Drawing.Color.Blue
        Me.Button_RemoveTestName.Location = New System.Drawing.Point(960, 160)
        Me.Button_RemoveTestName.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_RemoveTestName.Name = "Button_RemoveTestName"
        Me.Button_RemoveTestName.Size = New System.Drawing.Size(118, 46)
        Me.Button_RemoveTestName.TabIndex = 277
        Me.Button_RemoveTestName.Text = "Delete"
        Me.Button_RemoveTestName.UseVisualStyleBackColor = False
        '
        'DataGridView_TestName
        '
        Me.DataGridView_TestName.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridView_TestName.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_TestName.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnA1, Me.ColumnA2, Me.ColumnA3, Me.ColumnA4, Me.ColumnA9, Me.ColumnA10})
        Me.TableLayoutPanel3.SetColumnSpan(Me.DataGridView_TestName, 7)
        Me.DataGridView_TestName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_TestName.Location = New System.Drawing.Point(6, 220)
        Me.DataGridView_TestName.Margin = New System.Windows.Forms.Padding(6)
        Me.DataGridView_TestName.Name = "DataGridView_TestName"
        Me.DataGridView_TestName.RowHeadersWidth = 82
        Me.DataGridView_TestName.Size = New System.Drawing.Size(1074, 1166)
        Me.DataGridView_TestName.TabIndex = 0
        '
        'TextBox_TestName
        '
        Me.TextBox_TestName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox_TestName.ForeColor = System.Drawing.SystemColors.InfoText
        Me.TextBox_TestName.Location = New System.Drawing.Point(8, 100)
        Me.TextBox_TestName.Margin = New System.Windows.Forms.Padding(8)
        Me.TextBox_TestName.Name = "TextBox_TestName"
        Me.TextBox_TestName.Size = New System.Drawing.Size(201, 32)
        Me.TextBox_TestName.TabIndex = 275
        '
        'Prompt_Test_Parameter
        '
        Me.Prompt_Test_Parameter.AutoSize = True
        Me.Prompt_Test_Parameter.BackColor = System.Drawing.SystemColors.Info
        Me.TableLayoutPanel3.SetColumnSpan(Me.Prompt_Test_Parameter, 7)
        Me.Prompt_Test_Parameter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Prompt_Test_Parameter.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Prompt_Test_Parameter.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Prompt_Test_Parameter.Location = New System.Drawing.Point(6, 0)
        Me.Prompt_Test_Parameter.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Prompt_Test_Parameter.Name = "Prompt_Test_Parameter"
        Me.Prompt_Test_Parameter.Size = New System.Drawing.Size(1074, 56)
        Me.Prompt_Test_Parameter.TabIndex = 276
        Me.Prompt_Test_Parameter.Text = "Test Parameter"
        Me.Prompt_Test_Parameter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TestParameter_Selected
        '
        Me.TestParameter_Selected.BackColor = System.Drawing.SystemColors.Menu
        Me.TestParameter_Selected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestParameter_Selected.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TestParameter_Selected.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.TestParameter_Selected.FormattingEnabled = True
        Me.TestParameter_Selected.Location = New System.Drawing.Point(223, 98)
        Me.TestParameter_Selected.Margin = New System.Windows.Forms.Padding(6)
        Me.TestParameter_Selected.Name = "TestParameter_Selected"
        Me.TestParameter_Selected.Size = New System.Drawing.Size(161, 35)
        Me.TestParameter_Selected.TabIndex = 274
        Me.TestParameter_Selected.Text = "S_parameter"
        '
        'ComboBox_P1
        '
        Me.ComboBox_P1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ComboBox_P1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBox_P1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox_P1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.ComboBox_P1.FormattingEnabled = True
        Me.ComboBox_P1.Location = New System.Drawing.Point(396, 98)
        Me.ComboBox_P1.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBox_P1.Name = "ComboBox_P1"
        Me.ComboBox_P1.Size = New System.Drawing.Size(161, 35)
        Me.ComboBox_P1.TabIndex = 274
        Me.ComboBox_P1.Text = "P1"
        '
        'Button_LoadTestName
        '
        Me.Button_LoadTestName.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_LoadTestName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_LoadTestName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_LoadTestName.ForeColor = System.Drawing.Color.DarkOrange
        Me.Button_LoadTestName.Location = New System.Drawing.Point(225, 160)
        Me.Button_LoadTestName.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_LoadTestName.Name = "Button_LoadTestName"
        Me.Button_LoadTestName.Size = New System.Drawing.Size(157, 46)
        Me.Button_LoadTestName.TabIndex = 279
        Me.Button_LoadTestName.Text = "Load"
        Me.Button_LoadTestName.UseVisualStyleBackColor = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label12.ForeColor = System.Drawing.Color.Black
        Me.Label12.Location = New System.Drawing.Point(6, 56)
        Me.Label12.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(205, 36)
        Me.Label12.TabIndex = 280
        Me.Label12.Text = "Test Name"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ComboBox_P2
        '
        Me.ComboBox_P2.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ComboBox_P2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBox_P2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox_P2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.ComboBox_P2.FormattingEnabled = True
        Me.ComboBox_P2.Location = New System.Drawing.Point(569, 98)
        Me.ComboBox_P2.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBox_P2.Name = "ComboBox_P2"
        Me.ComboBox_P2.Size = New System.Drawing.Size(161, 35)
        Me.ComboBox_P2.TabIndex = 274
        Me.ComboBox_P2.Text = "P2"
        '
        'Button_AddTestName
        '
        Me.Button_AddTestName.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_AddTestName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_AddTestName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_AddTestName.ForeColor = System.Drawing.Color.Blue
        Me.Button_AddTestName.Location = New System.Drawing.Point(960, 100)
        Me.Button_AddTestName.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_AddTestName.Name = "Button_AddTestName"
        Me.Button_AddTestName.Size = New System.Drawing.Size(118, 44)
        Me.Button_AddTestName.TabIndex = 273
        Me.Button_AddTestName.Text = "Add"
        Me.Button_AddTestName.UseVisualStyleBackColor = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(223, 56)
        Me.Label13.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(161, 36)
        Me.Label13.TabIndex = 280
        Me.Label13.Text = "Parameter"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.ForeColor = System.Drawing.Color.Black
        Me.Label14.Location = New System.Drawing.Point(396, 56)
        Me.Label14.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(161, 36)
        Me.Label14.TabIndex = 280
        Me.Label14.Text = "Port1"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label15.ForeColor = System.Drawing.Color.Black
        Me.Label15.Location = New System.Drawing.Point(569, 56)
        Me.Label15.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(161, 36)
        Me.Label15.TabIndex = 280
        Me.Label15.Text = "Port2"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label16.ForeColor = System.Drawing.Color.Black
        Me.Label16.Location = New System.Drawing.Point(742, 56)
        Me.Label16.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(96, 36)
        Me.Label16.TabIndex = 280
        Me.Label16.Text = "Z ref"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.875!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.Black
        Me.Label17.Location = New System.Drawing.Point(850, 56)
        Me.Label17.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(96, 36)
        Me.Label17.TabIndex = 280
        Me.Label17.Text = "Risetime"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 4
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 37.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 23.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.Button_Save_DiffPair, 0, 3)
        Me.TableLayoutPanel8.Controls.Add(Me.DataGridView_DiffPair, 0, 4)
        Me.TableLayoutPanel8.Controls.Add(Me.Label10, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.TextBox_PairName, 0, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.Button_Add_DiffPair, 3, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.ComboBox_p, 1, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.ComboBox_n, 2, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.Button_Remove_DiffPair, 3, 3)
        Me.TableLayoutPanel8.Controls.Add(Me.Button_Load_DiffPair, 1, 3)
        Me.TableLayoutPanel8.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.Label3, 1, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.Label11, 2, 1)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(1158, 6)
        Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(6)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 5
        Me.TableLayoutPanel1.SetRowSpan(Me.TableLayoutPanel8, 2)
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 62.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(622, 1392)
        Me.TableLayoutPanel8.TabIndex = 23
        '
        'Button_Save_DiffPair
        '
        Me.Button_Save_DiffPair.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_Save_DiffPair.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_Save_DiffPair.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_Save_DiffPair.ForeColor = System.Drawing.Color.Blue
        Me.Button_Save_DiffPair.Location = New System.Drawing.Point(8, 160)
        Me.Button_Save_DiffPair.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_Save_DiffPair.Name = "Button_Save_DiffPair"
        Me.Button_Save_DiffPair.Size = New System.Drawing.Size(214, 46)
        Me.Button_Save_DiffPair.TabIndex = 279
        Me.Button_Save_DiffPair.Text = "Save"
        Me.Button_Save_DiffPair.UseVisualStyleBackColor = False
        '
        'DataGridView_DiffPair
        '
        Me.DataGridView_DiffPair.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridView_DiffPair.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_DiffPair.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn0, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        Me.TableLayoutPanel8.SetColumnSpan(Me.DataGridView_DiffPair, 10)
        Me.DataGridView_DiffPair.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_DiffPair.Location = New System.Drawing.Point(6, 220)
        Me.DataGridView_DiffPair.Margin = New System.Windows.Forms.Padding(6)
        Me.DataGridView_DiffPair.Name = "DataGridView_DiffPair"
        Me.DataGridView_DiffPair.RowHeadersWidth = 82
        Me.DataGridView_DiffPair.Size = New System.Drawing.Size(610, 1166)
        Me.DataGridView_DiffPair.TabIndex = 278
        '
        'DataGridViewTextBoxColumn0
        '
        Me.DataGridViewTextBoxColumn0.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn0.HeaderText = "Pair Name"
        Me.DataGridViewTextBoxColumn0.MinimumWidth = 100
        Me.DataGridViewTextBoxColumn0.Name = "DataGridViewTextBoxColumn0"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "p Port"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 30
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 50
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "n Port"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 30
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 50
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Info
        Me.TableLayoutPanel8.SetColumnSpan(Me.Label10, 4)
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label10.Location = New System.Drawing.Point(6, 0)
        Me.Label10.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(610, 56)
        Me.Label10.TabIndex = 277
        Me.Label10.Text = "Differential Pairs"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_PairName
        '
        Me.TextBox_PairName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox_PairName.ForeColor = System.Drawing.SystemColors.InfoText
        Me.TextBox_PairName.Location = New System.Drawing.Point(8, 100)
        Me.TextBox_PairName.Margin = New System.Windows.Forms.Padding(8)
        Me.TextBox_PairName.Name = "TextBox_PairName"
        Me.TextBox_PairName.Size = New System.Drawing.Size(214, 32)
        Me.TextBox_PairName.TabIndex = 275
        '
        'Button_Add_DiffPair
        '
        Me.Button_Add_DiffPair.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_Add_DiffPair.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_Add_DiffPair.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_Add_DiffPair.ForeColor = System.Drawing.Color.Blue
        Me.Button_Add_DiffPair.Location = New System.Drawing.Point(486, 100)
        Me.Button_Add_DiffPair.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_Add_DiffPair.Name = "Button_Add_DiffPair"
        Me.Button_Add_DiffPair.Size = New System.Drawing.Size(128, 44)
        Me.Button_Add_DiffPair.TabIndex = 273
        Me.Button_Add_DiffPair.Text = "Add"
        Me.Button_Add_DiffPair.UseVisualStyleBackColor = False
        '
        'ComboBox_p
        '
        Me.ComboBox_p.BackColor = System.Drawing.SystemColors.Menu
        Me.ComboBox_p.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBox_p.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox_p.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.ComboBox_p.FormattingEnabled = True
        Me.ComboBox_p.Location = New System.Drawing.Point(236, 98)
        Me.ComboBox_p.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBox_p.Name = "ComboBox_p"
        Me.ComboBox_p.Size = New System.Drawing.Size(112, 35)
        Me.ComboBox_p.TabIndex = 274
        Me.ComboBox_p.Text = "Port_p"
        '
        'ComboBox_n
        '
        Me.ComboBox_n.BackColor = System.Drawing.SystemColors.Menu
        Me.ComboBox_n.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ComboBox_n.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox_n.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.ComboBox_n.FormattingEnabled = True
        Me.ComboBox_n.Location = New System.Drawing.Point(360, 98)
        Me.ComboBox_n.Margin = New System.Windows.Forms.Padding(6)
        Me.ComboBox_n.Name = "ComboBox_n"
        Me.ComboBox_n.Size = New System.Drawing.Size(112, 35)
        Me.ComboBox_n.TabIndex = 274
        Me.ComboBox_n.Text = "Port_p"
        '
        'Button_Remove_DiffPair
        '
        Me.Button_Remove_DiffPair.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_Remove_DiffPair.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_Remove_DiffPair.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_Remove_DiffPair.ForeColor = System.Drawing.Color.Blue
        Me.Button_Remove_DiffPair.Location = New System.Drawing.Point(486, 160)
        Me.Button_Remove_DiffPair.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_Remove_DiffPair.Name = "Button_Remove_DiffPair"
        Me.Button_Remove_DiffPair.Size = New System.Drawing.Size(128, 46)
        Me.Button_Remove_DiffPair.TabIndex = 273
        Me.Button_Remove_DiffPair.Text = "Delete"
        Me.Button_Remove_DiffPair.UseVisualStyleBackColor = False
        '
        'Button_Load_DiffPair
        '
        Me.Button_Load_DiffPair.BackColor = System.Drawing.Color.PowderBlue
        Me.Button_Load_DiffPair.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_Load_DiffPair.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_Load_DiffPair.ForeColor = System.Drawing.Color.DarkOrange
        Me.Button_Load_DiffPair.Location = New System.Drawing.Point(238, 160)
        Me.Button_Load_DiffPair.Margin = New System.Windows.Forms.Padding(8)
        Me.Button_Load_DiffPair.Name = "Button_Load_DiffPair"
        Me.Button_Load_DiffPair.Size = New System.Drawing.Size(108, 46)
        Me.Button_Load_DiffPair.TabIndex = 279
        Me.Button_Load_DiffPair.Text = "Load"
        Me.Button_Load_DiffPair.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(6, 56)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(218, 36)
        Me.Label1.TabIndex = 280
        Me.Label1.Text = "Differential Pair"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(236, 56)
        Me.Label3.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 36)
        Me.Label3.TabIndex = 280
        Me.Label3.Text = "p port"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(360, 56)
        Me.Label11.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(112, 36)
        Me.Label11.TabIndex = 280
        Me.Label11.Text = "n port"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ZoomPan
        '
        Me.ZoomPan.Interval = 10
        '
        'ColumnA1
        '
        Me.ColumnA1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnA1.HeaderText = "Measurement Name"
        Me.ColumnA1.MinimumWidth = 120
        Me.ColumnA1.Name = "ColumnA1"
        '
        'ColumnA2
        '
        Me.ColumnA2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnA2.HeaderText = "Parameter"
        Me.ColumnA2.MinimumWidth = 80
        Me.ColumnA2.Name = "ColumnA2"
        '
        'ColumnA3
        '
        Me.ColumnA3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnA3.HeaderText = "P1"
        Me.ColumnA3.MinimumWidth = 80
        Me.ColumnA3.Name = "ColumnA3"
        '
        'ColumnA4
        '
        Me.ColumnA4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnA4.HeaderText = "P2"
        Me.ColumnA4.MinimumWidth = 80
        Me.ColumnA4.Name = "ColumnA4"
        '
        'ColumnA9
        '
        Me.ColumnA9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnA9.HeaderText = "Zref"
        Me.ColumnA9.MinimumWidth = 50
        Me.ColumnA9.Name = "ColumnA9"
        '
        'ColumnA10
        '
        Me.ColumnA10.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnA10.HeaderText = "Tr(ps)"
        Me.ColumnA10.MinimumWidth = 50
        Me.ColumnA10.Name = "ColumnA10"
        '
        'SnP_Tool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(2884, 1404)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.Name = "SnP_Tool"
        Me.Text = "SnP Tool"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.Z_Setting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RiseTime_Setting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_TestName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        CType(Me.DataGridView_DiffPair, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
