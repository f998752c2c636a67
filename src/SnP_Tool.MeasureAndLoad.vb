Imports ILNumerics
Imports System.IO

Partial Public Class SnP_Tool
    Inherits System.Windows.Forms.Form


#Region "Measurement and Export"
    ''' <summary>
    ''' Runs every row of Signal_list against SnPWFC. Impedance tests ("Z", "ZDD", "ZCC") go to Zres
    ''' as ohms versus time; every other parameter goes to Sdatares in dB. Row layout: 0 name, 1
    ''' parameter, 2 to 5 port numbers, 6 Zref, 7 rise time in ps.
    ''' </summary>
    Private Sub TakeMeasurement_click(sender As Object, e As EventArgs) Handles TakeMeasurement.Click
        ' The guard assumes Signal_list already exists; only the empty list is handled here.
        If Signal_list.Count < 1 Then
            MsgBox("Please Set or Load Differential pair and Test Parameter before taking any measurement.")
            Exit Sub
        End If

        Dim Sdatares As New WaveformCollection
        Dim Zres As New WaveformCollection

        Prompt_Main.ForeColor = Drawing.Color.Orange
        Prompt_Main.Text = "Taking Measurements ... "
        ' Lets the label repaint before the long loop blocks the UI thread.
        Application.DoEvents()

        For i = 0 To Signal_list.Count - 1

            ' String fields are converted implicitly to Integer and Double below, so a non-numeric
            ' port or Zref throws and ends the whole run.
            Dim testname As String = Signal_list(i)(0)
            Dim testsig As String = Signal_list(i)(1).ToUpper

            Dim port1Pos As Integer = Signal_list(i)(2)
            Dim port1Neg As Integer = Signal_list(i)(3)
            Dim port2Pos As Integer = Signal_list(i)(4)
            Dim port2Neg As Integer = Signal_list(i)(5)

            Dim Zref As Double = Signal_list(i)(6)
            ' The default rise time is 50 ps. An entry of "35" in field 7 becomes 35 * 10^-12 s. A
            ' value that will not convert is swallowed by the empty Catch, so the default is kept.
            Dim risetime As Double = 50 * 10 ^ -12

            If Not Signal_list(i)(7) = "" Then
                Try
                    risetime = Signal_list(i)(7) * 10 ^ -12
                Catch ex As Exception

                End Try
            End If


            '               -----------------     Handle impedance -------------------
            If testsig.IndexOf("Z") >= 0 Then
                '  First extract  port impedance 

                '  T11 - 
                Dim T11start As Double = -2 * 10 ^ -9
                ' Time window in seconds passed to the reflection routine: starts at -2 ns, ends
                ' at 2 ns, with -1 ns as the third time argument.
                Dim T11prestend As Double = -1 * 10 ^ -9
                Dim T11End As Double = 2 * 10 ^ -9

                Dim ReflectedWFC As New Waveform
                Dim ZWFC_Single As New Waveform
                Dim fs, Tpulse As Double
                Dim time_sample As Double


                If testsig = "Z" Then
                    Dim tempwfc As New Waveform
                    ' Flattened matrix index. For example, with 4 ports and ports 3 and 2, k = (3
                    ' - 1) * 4 + 2 - 1 = 9.
                    Dim k As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                    tempwfc = SnPWFC.Item(k)
                    fs = tempwfc.X.Delta
                    ' The pulse period is the reciprocal of the frequency step, times 10^-9. If
                    ' X.Delta is 0.01, Tpulse = 100 * 10^-9.
                    Tpulse = (1 / fs) * 1 * 10 ^ -9

                    ' Splits the pulse period into 50,000 samples. With Tpulse = 100 * 10^-9 this
                    ' gives a 2 * 10^-12 step.
                    time_sample = Tpulse / (50 * 1000)

                    WaveformSI.SDomainToTimeReflected(tempwfc, time_sample, risetime, T11start, T11End, T11prestend, Tpulse / 2 + T11prestend, TimeReturnType.Rho, "T11", 90, 10, ReflectedWFC, Zref, 0)
                    ' The window argument is the number of samples in 1 ns. For a 2 * 10^-12 step
                    ' that is 500. CInt rounds, so a step that does not divide 1 ns evenly gives a
                    ' rounded count.
                    WaveformSI.volts_to_ohms(ReflectedWFC, CInt(1 * 10 ^ -9 / time_sample), ZWFC_Single, 1, Zref, 0.9)
                    ZWFC_Single.Y.name = testname
                    ZWFC_Single.Y.primaryUnits = "Ohm"
                    ' The Y axis is renamed to the test name so each exported column carries that
                    ' name.
                    Zres.Add(ZWFC_Single)
                ElseIf testsig = "ZDD" Then

                    Dim tempwfc1 As New Waveform
                    Dim tempwfc2 As New Waveform
                    Dim tempwfc3 As New Waveform
                    Dim tempwfc4 As New Waveform
                    Dim k As Integer

                    ' Four entries are gathered for the pair: plus-to-plus, minus-to-plus,
                    ' plus-to-minus and minus-to-minus, taken from fields 2 to 5.
                    k = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                    tempwfc1 = SnPWFC.Item(k)
                    k = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                    tempwfc2 = SnPWFC.Item(k)
                    k = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                    tempwfc3 = SnPWFC.Item(k)
                    k = (port1Neg - 1) * NumberOfPorts + port2Neg - 1
                    tempwfc4 = SnPWFC.Item(k)

                    Dim tempTDDwfc As New Waveform

                    ' Differential combination (S11 - S21 - S12 + S22) / 2 of the gathered terms.
                    ' The differential reference is twice Zref, so Zref * 2 goes to both
                    ' conversions.
                    tempTDDwfc = (tempwfc1 - tempwfc2 - tempwfc3 + tempwfc4) / 2

                    fs = tempTDDwfc.X.Delta
                    Tpulse = (1 / fs) * 1 * 10 ^ -9

                    time_sample = Tpulse / (50 * 1000)

                    WaveformSI.SDomainToTimeReflected(tempTDDwfc, time_sample, risetime, T11start, T11End, T11prestend, Tpulse / 2 + T11prestend, TimeReturnType.Rho, "TDD11", 90, 10, ReflectedWFC, Zref * 2, 0)
                    WaveformSI.volts_to_ohms(ReflectedWFC, CInt(1 * 10 ^ -9 / time_sample), ZWFC_Single, 1, Zref * 2, 0.9)
                    ZWFC_Single.Y.name = testname
                    ZWFC_Single.Y.primaryUnits = "Ohm"
                    Zres.Add(ZWFC_Single)
                ElseIf testsig = "ZCC" Then

                    Dim tempwfc1 As New Waveform
                    Dim tempwfc2 As New Waveform
                    Dim tempwfc3 As New Waveform
                    Dim tempwfc4 As New Waveform
                    Dim k As Integer

                    k = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                    tempwfc1 = SnPWFC.Item(k)
                    k = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                    tempwfc2 = SnPWFC.Item(k)
                    k = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                    tempwfc3 = SnPWFC.Item(k)
                    k = (port1Neg - 1) * NumberOfPorts + port2Neg - 1
                    tempwfc4 = SnPWFC.Item(k)

                    Dim tempTCCwfc As New Waveform

                    ' Common-mode combination: the sum of all four terms divided by 2.
                    tempTCCwfc = (tempwfc1 + tempwfc2 + tempwfc3 + tempwfc4) / 2

                    fs = tempTCCwfc.X.Delta
                    Tpulse = (1 / fs) * 1 * 10 ^ -9

                    time_sample = Tpulse / (50 * 1000)

                    WaveformSI.SDomainToTimeReflected(tempTCCwfc, time_sample, risetime, T11start, T11End, T11prestend, Tpulse / 2 + T11prestend, TimeReturnType.Rho, "TCC11", 90, 10, ReflectedWFC, Zref / 2, 0)
                    ' The common-mode reference is half of Zref, so Zref / 2 goes to both
                    ' conversions.
                    WaveformSI.volts_to_ohms(ReflectedWFC, CInt(1 * 10 ^ -9 / time_sample), ZWFC_Single, 1, Zref / 2, 0.9)
                    ZWFC_Single.Y.name = testname
                    ZWFC_Single.Y.primaryUnits = "Ohm"
                    Zres.Add(ZWFC_Single)

                End If

            Else

                '                -----------------     Handle S parameters -------------------
                ' first conver z0 to reference impedance 

                Dim Zref_SnPWFC As New WaveformCollection
                ' Renormalises the whole collection from the file's Z0 to this row's Zref. It runs
                ' again for every S test, since each row may carry its own Zref.
                Zref_SnPWFC = wfCalculation.SnPTansformZ0ToZref(SnPWFC, Z0, Zref)
                If testsig = "S" Then
                    Dim tempRefWFC As New Waveform
                    Dim Sdatadb As New Waveform
                    Dim k As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                    tempRefWFC = Zref_SnPWFC.Item(k)

                    ' Converts the complex waveform to dB and names it after the test.
                    wfCalculation.calc_RI_dB(tempRefWFC, testname, Sdatadb)
                    Sdatares.Add(Sdatadb)

                ElseIf testsig = "SSD" Or testsig = "SSC" Or testsig = "CMRR2" Then

                    ' Single-ended-to-mixed-mode tests on the stimulus side: the plus-port row
                    ' against the plus and minus columns of field 4 and field 5.
                    Dim tempSxxPost As New Waveform
                    Dim k As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                    tempSxxPost = Zref_SnPWFC.Item(k)

                    Dim tempSxxNeg As New Waveform
                    k = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                    tempSxxNeg = Zref_SnPWFC.Item(k)

                    Dim tempSdataRI As New Waveform
                    Dim Sdatadb As New Waveform

                    If testsig = "SSD" Then
                        ' Dividing by the square root of 2 keeps single-ended to mixed-mode power
                        ' consistent. SSC uses the sum, SSD the difference, and CMRR2 their
                        ' complex ratio before conversion to dB.
                        tempSdataRI = (tempSxxPost - tempSxxNeg) / Math.Sqrt(2)
                    ElseIf testsig = "SSC" Then
                        tempSdataRI = (tempSxxPost + tempSxxNeg) / Math.Sqrt(2)
                    ElseIf testsig = "CMRR2" Then
                        tempSdataRI = (tempSxxPost - tempSxxNeg) / (tempSxxPost + tempSxxNeg)
                    End If

                    wfCalculation.calc_RI_dB(tempSdataRI, testname, Sdatadb)
                    Sdatares.Add(Sdatadb)

                ElseIf testsig = "SDS" Or testsig = "SCS" Or testsig = "CMRR1" Then

                    ' Mirror of the block above: fixed column (field 4), rows taken from the plus
                    ' and minus ports in fields 2 and 3.
                    Dim tempSxxPost As New Waveform
                    Dim k As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                    tempSxxPost = Zref_SnPWFC.Item(k)

                    Dim tempSxxNeg As New Waveform
                    k = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                    tempSxxNeg = Zref_SnPWFC.Item(k)

                    Dim tempSdataRI As New Waveform
                    Dim Sdatadb As New Waveform

                    If testsig = "SDS" Then
                        tempSdataRI = (tempSxxPost - tempSxxNeg) / Math.Sqrt(2)
                    ElseIf testsig = "SCS" Then
                        tempSdataRI = (tempSxxPost + tempSxxNeg) / Math.Sqrt(2)
                    ElseIf testsig = "CMRR1" Then
                        tempSdataRI = (tempSxxPost - tempSxxNeg) / (tempSxxPost + tempSxxNeg)
                    End If

                    wfCalculation.calc_RI_dB(tempSdataRI, testname, Sdatadb)
                    Sdatares.Add(Sdatadb)

                Else

                    ' Four-term mixed-mode tests. All four entries come from the renormalised
                    ' collection, so they share Zref.
                    Dim tempSxxPostPost As New Waveform
                    Dim tempSxxPostNeg As New Waveform
                    Dim tempSxxNegPost As New Waveform
                    Dim tempSxxNegNeg As New Waveform
                    Dim k As Integer

                    k = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                    tempSxxPostPost = Zref_SnPWFC.Item(k)
                    k = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                    tempSxxPostNeg = Zref_SnPWFC.Item(k)
                    k = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                    tempSxxNegPost = Zref_SnPWFC.Item(k)
                    k = (port1Neg - 1) * NumberOfPorts + port2Neg - 1
                    tempSxxNegNeg = Zref_SnPWFC.Item(k)

                    Dim tempSdataRI As New Waveform
                    Dim Sdatadb As New Waveform

                    If testsig = "SDD" Then
                        tempSdataRI = (tempSxxPostPost - tempSxxPostNeg - tempSxxNegPost + tempSxxNegNeg) / 2
                    ElseIf testsig = "SCD" Or testsig = "SCD21-SDD21" Or testsig = "CMRR" Then
                        ' SCD21-SDD21 and CMRR first compute the SCD combination. The SDD term is
                        ' subtracted in dB further down.
                        tempSdataRI = (tempSxxPostPost + tempSxxPostNeg - tempSxxNegPost - tempSxxNegNeg) / 2
                    ElseIf testsig = "SDC" Then
                        tempSdataRI = (tempSxxPostPost - tempSxxPostNeg + tempSxxNegPost - tempSxxNegNeg) / 2
                    ElseIf testsig = "SCC" Then
                        tempSdataRI = (tempSxxPostPost + tempSxxPostNeg + tempSxxNegPost + tempSxxNegNeg) / 2
                    Else
                        ' Any parameter name not listed above falls back to the first waveform of
                        ' the collection, so an unknown name still yields a curve.
                        tempSdataRI = Zref_SnPWFC.Item(0)
                    End If

                    wfCalculation.calc_RI_dB(tempSdataRI, testname, Sdatadb)

                    If testsig = "SCD21-SDD21" Then
                        tempSdataRI = (tempSxxPostPost - tempSxxPostNeg - tempSxxNegPost + tempSxxNegNeg) / 2
                        Dim sddsdb As New Waveform
                        wfCalculation.calc_RI_dB(tempSdataRI, testname, sddsdb)
                        ' A dB difference, SCD minus SDD. Each waveform was converted separately,
                        ' so this is a ratio of magnitudes and not a complex difference.
                        Sdatadb = Sdatadb - sddsdb
                        Sdatadb.Y.name = testname
                    End If

                    If testsig = "CMRR" Then
                        tempSdataRI = (tempSxxPostPost - tempSxxPostNeg - tempSxxNegPost + tempSxxNegNeg) / 2
                        Dim sddsdb As New Waveform
                        wfCalculation.calc_RI_dB(tempSdataRI, testname, sddsdb)
                        ' CMRR is the reverse: SDD in dB minus SCD in dB, giving a positive value
                        ' when common-mode conversion is below the differential response.
                        Sdatadb = sddsdb - Sdatadb
                        Sdatadb.Y.name = testname
                    End If

                    Sdatares.Add(Sdatadb)

                End If

            End If

        Next

        Prompt_Main.ForeColor = Drawing.Color.Blue
        Prompt_Main.Text = "Measurement Completed."

        If ExportData.Checked Then

            ' Bare file names, so the CSVs land in the current working directory, which
            ' OpenFolder_Click opens. Format is called once per file, so the two timestamps can
            ' differ by a second.
            Sdatares.ExportCSV_Mag("Sparam_dB_" & SnP_Filename & "_" & Format(DateTime.Now, "yyyyMMdd_HHmmss") & ".csv", Nothing)
            Zres.ExportCSV("Zparam_Ohms_" & SnP_Filename & "_" & Format(DateTime.Now, "yyyyMMdd_HHmmss") & ".csv", Nothing)

        End If


    End Sub


    ''' <summary>
    ''' Opens the working directory, where the exports are written, in the shell. Any failure is
    ''' reported in a message box instead of propagating.
    ''' </summary>
    Private Sub OpenFolder_Click(sender As Object, e As EventArgs) Handles OpenFolder.Click
        Dim path As String = Directory.GetCurrentDirectory()
        Try
            Process.Start(path)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

#End Region


#Region "Load SnP file functions"

    ''' <summary>
    ''' Linear search by waveform name that returns the first match. When nothing matches, it
    ''' returns False and leaves Sdata as the caller passed it.
    ''' </summary>
    Private Function SelectWaveform(SnPWFC As WaveformCollection, dataname As String, ByRef Sdata As Waveform) As Boolean

        SelectWaveform = False

        For i = 0 To SnPWFC.WaveformNames.Length - 1
            If SnPWFC.WaveformNames(i) = dataname Then
                Sdata = SnPWFC.Item(i)
                SelectWaveform = True
                Exit For
            End If
        Next



    End Function

    ''' <summary>
    ''' Imports the chosen SnP file, then fills the info boxes and appends dB waveforms for 1-, 2-
    ''' and 3-port files. It then rebuilds the pair and signal lists and can export the collection.
    ''' </summary>
    Private Sub Load_SnP_Click(sender As Object, e As EventArgs) Handles Load_SnP.Click

        Dim sdata11 As New Waveform
        Dim sdata12 As New Waveform
        Dim sdata13 As New Waveform
        Dim sdata21 As New Waveform
        Dim sdata22 As New Waveform
        Dim sdata23 As New Waveform
        Dim sdata31 As New Waveform
        Dim sdata32 As New Waveform
        Dim sdata33 As New Waveform

        Dim SnPWFC_new As New WaveformCollection
        Dim NumberOfPorts_new As Integer
        Dim Z0_new As Double

        If (OpenFileDialog1.ShowDialog() = DialogResult.OK) Then
            ' Both buttons stay disabled while importing so neither handler runs on a half-built
            ' collection. Every exit path below turns them back on.
            Load_SnP.Enabled = False
            TakeMeasurement.Enabled = False
            datapath.Text = OpenFileDialog1.FileName
            Dim Position_of_slash As Integer = InStr(StrReverse(datapath.Text), IO.Path.DirectorySeparatorChar)

            ' Takes the text after the last directory separator. For "/x/a.s2p" the reversed
            ' string has "/" at position 6, giving start 8 - 6 + 2 = 4 and length 5, which is
            ' "a.s2p".
            SnP_Filename = Mid(datapath.Text, Len(datapath.Text) - Position_of_slash + 2, Position_of_slash - 1)
            ' The last three characters, uppercased, pick the dB breakdown below. ".s4p" and
            ' larger files get none.
            Dim datatype As String = Mid(datapath.Text, Len(datapath.Text) - 2, 3).ToUpper

            Prompt_Main.Text = "Importing SnP file ... ... " & datapath.Text
            Prompt_Main.ForeColor = Drawing.Color.DarkOrange
            Application.DoEvents()

            If ImportSnP.ImportSnPFile(datapath.Text, SnPWFC_new, Frequency, NumberOfPorts_new, Z0_new) = WaveformErrors.NoError Then

                ' SnPWFC, NumberOfPorts and Z0 change only on success, so a failed import leaves
                ' the previous data in place for measurements.
                SnPWFC = SnPWFC_new
                NumberOfPorts = NumberOfPorts_new
                Z0 = Z0_new

            Else

                MsgBox(" SnP data import ERROR!" & vbCrLf & vbCrLf & datapath.Text)

                Prompt_Main.ForeColor = Drawing.Color.Red
                Prompt_Main.Text = "Data import Error!      " & datapath.Text

                Load_SnP.Enabled = True
                TakeMeasurement.Enabled = True

                Exit Sub
            End If


            Prompt_Main.ForeColor = Drawing.Color.Orange
            Prompt_Main.Text = "procsssing S" & NumberOfPorts & "P data ... ..."

            ' Implicit conversions of numbers to text for display. Frequency.Min and Max come from
            ' LINQ over the array returned by the import.
            box_Z0.Text = Z0
            box_NumberOfPorts.Text = NumberOfPorts
            box_StartFreq.Text = Frequency.Min
            box_StopFreq.Text = Frequency.Max
            box_NumberOfPoints.Text = SnPWFC_new.NumberPoints


            Application.DoEvents()


            ' Break down the S file. 
            If datatype = "S3P" Then

                ' The "Sr_c" names from the import become dB waveforms named "Src". They are
                ' appended after the existing items, so the indices used in TakeMeasurement_click
                ' still reach the raw data.
                wfCalculation.calcSxxdB(SnPWFC_new, "S1_1", "S11", sdata11)
                wfCalculation.calcSxxdB(SnPWFC_new, "S1_2", "S12", sdata12)
                wfCalculation.calcSxxdB(SnPWFC_new, "S1_3", "S13", sdata13)
                wfCalculation.calcSxxdB(SnPWFC_new, "S2_1", "S21", sdata21)
                wfCalculation.calcSxxdB(SnPWFC_new, "S2_2", "S22", sdata22)
                wfCalculation.calcSxxdB(SnPWFC_new, "S2_3", "S23", sdata23)
                wfCalculation.calcSxxdB(SnPWFC_new, "S3_1", "S31", sdata31)
                wfCalculation.calcSxxdB(SnPWFC_new, "S3_2", "S32", sdata32)
                wfCalculation.calcSxxdB(SnPWFC_new, "S3_3", "S33", sdata33)
                SnPWFC_new.Add(sdata11)
                SnPWFC_new.Add(sdata12)
                SnPWFC_new.Add(sdata13)
                SnPWFC_new.Add(sdata21)
                SnPWFC_new.Add(sdata22)
                SnPWFC_new.Add(sdata23)
                SnPWFC_new.Add(sdata31)
                SnPWFC_new.Add(sdata32)
                SnPWFC_new.Add(sdata33)

            ElseIf datatype = "S2P" Then

                wfCalculation.calcSxxdB(SnPWFC_new, "S1_1", "S11", sdata11)
                wfCalculation.calcSxxdB(SnPWFC_new, "S1_2", "S12", sdata12)
                wfCalculation.calcSxxdB(SnPWFC_new, "S2_1", "S21", sdata21)
                wfCalculation.calcSxxdB(SnPWFC_new, "S2_2", "S22", sdata22)
                SnPWFC_new.Add(sdata11)
                SnPWFC_new.Add(sdata12)
                SnPWFC_new.Add(sdata21)
                SnPWFC_new.Add(sdata22)

            ElseIf datatype = "S1P" Then

                wfCalculation.calcSxxdB(SnPWFC_new, "S1_1", "S11", sdata11)
                SnPWFC_new.Add(sdata11)

            End If

            Prompt_Main.ForeColor = Drawing.Color.Green
            Prompt_Main.Text = "S" & NumberOfPorts & "P data processing completed, please set test parameter and start measurement."

            ' adding setup

            setupDiffPair()
            ' The lists are rebuilt only after the collection and NumberOfPorts are final, because
            ' the port choices depend on them.
            updateSignalList()

            Load_SnP.Enabled = True
            TakeMeasurement.Enabled = True

            If Export_RIdB.Checked Then
                ' This export includes the appended dB waveforms. Z0 is embedded in the file name.
                SnPWFC_new.ExportCSV("Sparam_RI_dB_Z" & Z0 & "_ohms_" & SnP_Filename & "_" & Format(DateTime.Now, "yyyyMMdd_HHmmss") & ".csv", Nothing)
            End If

        End If

    End Sub


#End Region




    ''' <summary>
    ''' Adds one named test after checking that a name, parameter and both ports are chosen. It then
    ''' refreshes the grid and Signal_list.
    ''' </summary>
    Private Sub Button_AddTestName_Click(sender As Object, e As EventArgs) Handles Button_AddTestName.Click
        If TextBox_TestName.Text <> "" And TestParameter_Selected.SelectedIndex > -1 And ComboBox_P1.SelectedIndex > -1 And ComboBox_P2.SelectedIndex > -1 Then
            Dim temp1D(5) As String

            Dim i As Integer

            For i = 0 To TestName_list.Count - 1
                ' Names are compared trimmed and case-insensitively, so "diff1" is rejected when
                ' "Diff1" exists.
                If TestName_list.Item(i)(0).ToUpper = TextBox_TestName.Text.Trim.ToUpper Then
                    MsgBox("Name " & TextBox_TestName.Text & " already used, please try another name")
                    Exit Sub
                End If

            Next

            temp1D(0) = TextBox_TestName.Text.Trim
            temp1D(1) = TestParameter_Selected.SelectedItem
            temp1D(2) = ComboBox_P1.SelectedItem
            temp1D(3) = ComboBox_P2.SelectedItem

            ' Reads Z_Setting into the Zref field even when the control is hidden. A hidden
            ' control stores 50 in the row instead.
            Zref = Convert.ToDouble(Z_Setting.Value)

            If Z_Setting.Visible Then
                temp1D(4) = Zref
            Else
                temp1D(4) = 50
            End If
            If RiseTime_Setting.Visible Then
                ' The rise time is stored as entered, without scaling. TakeMeasurement_click later
                ' multiplies it by 10^-12.
                temp1D(5) = RiseTime_Setting.Value
            Else
                temp1D(5) = ""
            End If

            TestName_list.Add(temp1D)


            ' Rows whose parameter contains no "Z" are overwritten with the newest Zref, so one
            ' Zref is shared by all of them.
            For i = 0 To TestName_list.Count - 1
                If TestName_list.Item(i)(1).ToUpper.IndexOf("Z") < 0 Then
                    TestName_list.Item(i)(4) = Zref
                End If
            Next


            ' The grid is rebuilt from the list, copying columns 0 to 5, so it needs at least six
            ' columns.
            DataGridView_TestName.Rows.Clear()
            For i = 0 To TestName_list.Count - 1
                DataGridView_TestName.Rows.Add(1)
                For j = 0 To 5
                    DataGridView_TestName.Item(j, i).Value = TestName_list.Item(i)(j)
                Next

            Next
        End If

        ' Runs even when validation failed, so Signal_list is refreshed after every click.
        updateSignalList()
    End Sub


    ''' <summary>
    ''' Removes \ / : * ? " &lt; &gt; | as they are typed, the characters Windows forbids in file
    ''' names.
    ''' </summary>
    Private Sub TextBox_TestName_TextChanged(sender As Object, e As EventArgs) Handles TextBox_TestName.TextChanged

        Dim testName As String = TextBox_TestName.Text

        If testName.IndexOf("\") >= 0 Or
            testName.IndexOf("/") >= 0 Or
            testName.IndexOf(":") >= 0 Or
            testName.IndexOf("*") >= 0 Or
            testName.IndexOf("?") >= 0 Or
            testName.IndexOf("""") >= 0 Or
            testName.IndexOf("<") >= 0 Or
            testName.IndexOf(">") >= 0 Or
            testName.IndexOf("|") >= 0 Then

            testName = testName.Replace("\", "").Replace("/", "").Replace(":", "").Replace("*", "").Replace("?", "").Replace("""", "").Replace("<", "").Replace(">", "").Replace("|", "")
            ' Writing Text raises this handler again. The second pass finds nothing to strip, so
            ' the recursion stops after one level.
            TextBox_TestName.Text = testName
            ' Moves the caret to the end so typing continues after the cleaned text.
            TextBox_TestName.Select(TextBox_TestName.Text.Length, 1)
        End If
        TextBox_TestName.Text = testName
    End Sub
End Class
