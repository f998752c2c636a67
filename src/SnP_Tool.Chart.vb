Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting


Partial Public Class SnP_Tool
    Inherits System.Windows.Forms.Form

    Private Sub MeasureAndShowChart()
        If SnPWFC.Values.Count = 0 Then
            MsgBox("Please load SnP data before taking any measurement.")
            Exit Sub
        End If
        If Signal_list.Count < 1 Then
            MsgBox("Please Set or Load Differential pair and Test Parameter before taking any measurement.")
            Exit Sub
        End If
        ' If several entries share the selected name, the last one wins because the loop does not
        ' stop at the first match.
        Dim test_index As Integer = -1
        For i = 0 To Signal_list.Count - 1
            If Signal_list(i)(0) = TestName_selected Then
                test_index = i
            End If
        Next
        If test_index = -1 Then
            MsgBox("Please verify Differential Pair and Test name definition.")
            Exit Sub
        End If

        Prompt_Main.ForeColor = Color.Orange
        Prompt_Main.Text = "Taking Measurements ... "
        ' Lets the orange status text repaint before the calculation blocks the UI thread.
        Application.DoEvents()

        Dim Test_parameter As String = Signal_list(test_index)(1).ToUpper()

        ' Entry fields are text and are converted implicitly: 2 to 5 are 1-based port numbers, 6
        ' is the reference impedance and 7 is an optional resolution in picoseconds.
        Dim port1Pos As Integer = Signal_list(test_index)(2)
        Dim port1Neg As Integer = Signal_list(test_index)(3)
        Dim port2Pos As Integer = Signal_list(test_index)(4)
        Dim port2Neg As Integer = Signal_list(test_index)(5)
        Dim re_Z As Double = Signal_list(test_index)(6)
        ' Default resolution is 50 ps; a field 7 of "20" gives 2.0E-11, and text that fails to
        ' convert leaves the default in place.
        Dim tdr_res As Double = 5.0E-11
        If Not Signal_list(test_index)(7) = "" Then
            Try
                tdr_res = Signal_list(test_index)(7) * 1.0E-12
            Catch ex As Exception

            End Try

        End If

        ' Any parameter containing Z, for example Z, ZDD or ZCC, takes the time-domain path, so
        ' the S branch sees only names without Z.
        If Test_parameter.IndexOf("Z") >= 0 Then
            Dim xmin As Double = -2.0E-9
            Dim xmax As Double = 2.0E-9
            Dim tshift As Double = -1.0E-9

            Dim t11 As New Waveform
            Dim Z11 As New Waveform
            Dim tdr_Deltatime As Double
            If Test_parameter = "Z" Then
                Dim fd_s As New Waveform
                ' Row port1Pos, column port2Pos; with 4 ports, ports 1 and 3 give (0*4)+2 = 2.
                Dim idx_sd As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                fd_s = SnPWFC(idx_sd)
                Dim fs As Double = fd_s.X.Delta
                ' Example: a frequency step of 0.01 gives Tpulse = 1/0.01*1e-9 = 1e-7, so
                ' tdr_Deltatime = 2e-12 and the volts_to_ohms scale 1e-9/tdr_Deltatime = 500.
                Dim Tpulse As Double = 1 / (fs) * 1.0E-9
                tdr_Deltatime = Tpulse / 50000
                WaveformSI.SDomainToTimeReflected(fd_s, tdr_Deltatime, tdr_res, xmin, xmax, tshift,
                                       Tpulse / 2 + tshift, TimeReturnType.Rho, "T11", 90, 10, t11, re_Z, 0)
                ' Converts the reflected time response in t11 into an impedance curve in Z11
                ' against re_Z.
                WaveformSI.volts_to_ohms(t11, 1.0E-9 / tdr_Deltatime, Z11, 1, re_Z, 0.9)
                Z11.Y.name = TestName_selected
                Z11.Y.primaryUnits = "Ohm"


            ElseIf Test_parameter = "ZDD" Then

                Dim fd_s11 As New Waveform
                Dim idx_sd As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                fd_s11 = SnPWFC(idx_sd)

                Dim fd_s12 As New Waveform
                idx_sd = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                fd_s12 = SnPWFC(idx_sd)


                Dim fd_s21 As New Waveform
                idx_sd = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                fd_s21 = SnPWFC(idx_sd)

                Dim fd_s22 As New Waveform
                idx_sd = (port1Neg - 1) * NumberOfPorts + port2Neg - 1
                fd_s22 = SnPWFC(idx_sd)

                Dim fd_s As New Waveform
                ' Differential-mode reflection from the four single-ended terms, which is why the
                ' steps below use twice re_Z as the reference.
                fd_s = (fd_s11 - fd_s12 - fd_s21 + fd_s22) / 2

                Dim fs As Double = fd_s.X.Delta
                Dim Tpulse As Double = 1 / (fs) * 1.0E-9
                tdr_Deltatime = Tpulse / 50000
                WaveformSI.SDomainToTimeReflected(fd_s, tdr_Deltatime, tdr_res, xmin, xmax, tshift, Tpulse / 2 + tshift, TimeReturnType.Rho, "TDD11", 90, 10, t11, re_Z * 2, 0)
                WaveformSI.volts_to_ohms(t11, 1.0E-9 / tdr_Deltatime, Z11, 1, re_Z * 2, 0.9)
                Z11.Y.name = TestName_selected
                Z11.Y.primaryUnits = "Ohm"
            ElseIf Test_parameter = "ZCC" Then

                Dim fd_s11 As New Waveform
                Dim idx_sd As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                fd_s11 = SnPWFC(idx_sd)

                Dim fd_s12 As New Waveform
                idx_sd = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                fd_s12 = SnPWFC(idx_sd)


                Dim fd_s21 As New Waveform
                idx_sd = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                fd_s21 = SnPWFC(idx_sd)

                Dim fd_s22 As New Waveform
                idx_sd = (port1Neg - 1) * NumberOfPorts + port2Neg - 1
                fd_s22 = SnPWFC(idx_sd)

                Dim fd_s As New Waveform
                ' Common-mode combination; this branch passes re_Z*2 to the time conversion but
                ' re_Z/2 to volts_to_ohms.
                fd_s = (fd_s11 + fd_s12 + fd_s21 + fd_s22) / 2

                Dim fs As Double = fd_s.X.Delta
                Dim Tpulse As Double = 1 / (fs) * 1.0E-9
                tdr_Deltatime = Tpulse / 50000
                WaveformSI.SDomainToTimeReflected(fd_s, tdr_Deltatime, tdr_res, xmin, xmax, tshift, Tpulse / 2 + tshift, TimeReturnType.Rho, "TCC11", 90, 10, t11, re_Z * 2, 0)
                WaveformSI.volts_to_ohms(t11, 1.0E-9 / tdr_Deltatime, Z11, 1, re_Z / 2, 0.9)
                Z11.Y.name = TestName_selected
                Z11.Y.primaryUnits = "Ohm"

            End If
            ' FindByName returns Nothing for a missing series, so Contains is false and a new
            ' FastLine series is created; an existing one keeps its style and only loses its
            ' points.
            If Chart1.Series.Contains(Chart1.Series.FindByName(TestName_selected)) Then
                Chart1.Series(TestName_selected).Points.Clear()
            Else
                Chart1.Series.Add(TestName_selected)
                Chart1.Series(TestName_selected).ChartType = SeriesChartType.FastLine
            End If


            For i = 0 To Z11.NumberPoints - 1
                ' X is rebuilt from the index rather than read from Z11: for example, with
                ' tdr_Deltatime 2e-12, point 500 is -1e-9+1e-9 = 0, giving 0.000 ns.
                Chart1.Series(TestName_selected).Points.AddXY(Math.Round((tshift + tdr_Deltatime * i) * 1000000000, 3), Z11.Y.primaryData(i))
            Next
            Chart1.Series(TestName_selected).ToolTip = TestName_selected + "   #VALX{0.000}ns,     #VALY{0.00}Ohms "
        Else  '  S parameter
            Dim wfc_all_ports_z_ref As New WaveformCollection
            ' Renormalizes every port from Z0 to the test impedance before any element is picked,
            ' so all combinations below use re_Z-referenced data.
            wfc_all_ports_z_ref = wfCalculation.SnPTansformZ0ToZref(SnPWFC, Z0, re_Z)

            Dim wf_port As New Waveform
            Dim wf_port_c As New Waveform

            If Test_parameter = "S" Then

                Dim idx_s As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                wf_port = wfc_all_ports_z_ref(idx_s)
                wfCalculation.calc_RI_dB(wf_port, TestName_selected, wf_port_c)
            ElseIf Test_parameter = "SSD" Or Test_parameter = "SSC" Or Test_parameter = "CMRR2" Then
                Dim wf_s1 As New Waveform
                Dim idx_s As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                wf_s1 = wfc_all_ports_z_ref(idx_s)

                Dim wf_s2 As New Waveform
                idx_s = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                wf_s2 = wfc_all_ports_z_ref(idx_s)
                If Test_parameter = "SSD" Then
                    wf_port = (wf_s1 - wf_s2) / Math.Sqrt(2)
                ElseIf Test_parameter = "SSC" Then
                    wf_port = (wf_s1 + wf_s2) / Math.Sqrt(2)
                ElseIf Test_parameter = "CMRR2" Then
                    ' A complex ratio of the difference to the sum of the two terms, with no
                    ' sqrt(2) scaling.
                    wf_port = (wf_s1 - wf_s2) / (wf_s1 + wf_s2)
                End If
                wfCalculation.calc_RI_dB(wf_port, TestName_selected, wf_port_c)
            ElseIf Test_parameter = "SDS" Or Test_parameter = "SCS" Or Test_parameter = "CMRR1" Then
                Dim wf_s1 As New Waveform
                Dim idx_s As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                wf_s1 = wfc_all_ports_z_ref(idx_s)

                Dim wf_s2 As New Waveform
                idx_s = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                wf_s2 = wfc_all_ports_z_ref(idx_s)
                If Test_parameter = "SDS" Then
                    wf_port = (wf_s1 - wf_s2) / Math.Sqrt(2)
                ElseIf Test_parameter = "SCS" Then
                    wf_port = (wf_s1 + wf_s2) / Math.Sqrt(2)
                ElseIf Test_parameter = "CMRR1" Then
                    wf_port = (wf_s1 - wf_s2) / (wf_s1 + wf_s2)
                End If
                wfCalculation.calc_RI_dB(wf_port, TestName_selected, wf_port_c)
            Else
                ' Mixed-mode cases need all four single-ended terms built from the two row ports
                ' and the two column ports.
                Dim wf_s11 As New Waveform
                Dim idx_s As Integer = (port1Pos - 1) * NumberOfPorts + port2Pos - 1
                wf_s11 = wfc_all_ports_z_ref(idx_s)

                Dim wf_s12 As New Waveform
                idx_s = (port1Neg - 1) * NumberOfPorts + port2Pos - 1
                wf_s12 = wfc_all_ports_z_ref(idx_s)

                Dim wf_s21 As New Waveform
                idx_s = (port1Pos - 1) * NumberOfPorts + port2Neg - 1
                wf_s21 = wfc_all_ports_z_ref(idx_s)

                Dim wf_s22 As New Waveform
                idx_s = (port1Neg - 1) * NumberOfPorts + port2Neg - 1
                wf_s22 = wfc_all_ports_z_ref(idx_s)
                If Test_parameter = "SDD" Then
                    wf_port = (wf_s11 - wf_s12 - wf_s21 + wf_s22) / 2
                ElseIf Test_parameter = "SCD" Or Test_parameter = "SCD21-SDD21" Or Test_parameter = "CMRR" Then
                    ' SCD21-SDD21 and CMRR start from the SCD combination here, and the SDD term
                    ' is subtracted after the dB conversion below.
                    wf_port = (wf_s11 + wf_s12 - wf_s21 - wf_s22) / 2
                ElseIf Test_parameter = "SDC" Then
                    wf_port = (wf_s11 - wf_s12 + wf_s21 - wf_s22) / 2
                ElseIf Test_parameter = "SCC" Then
                    wf_port = (wf_s11 + wf_s12 + wf_s21 + wf_s22) / 2
                Else
                    ' An unrecognized parameter name plots the first matrix element instead of
                    ' stopping.
                    wf_port = wfc_all_ports_z_ref(0)
                End If
                wfCalculation.calc_RI_dB(wf_port, TestName_selected, wf_port_c)
                ' Subtraction happens after calc_RI_dB, so the curve is a difference of dB values,
                ' SCD minus SDD.
                If Test_parameter = "SCD21-SDD21" Then
                    wf_port = (wf_s11 - wf_s12 - wf_s21 + wf_s22) / 2
                    Dim wf_port_sdd21 As New Waveform
                    wfCalculation.calc_RI_dB(wf_port, TestName_selected, wf_port_sdd21)

                    ' The difference is a new waveform, so the series name has to be set again.
                    wf_port_c = wf_port_c - wf_port_sdd21
                    wf_port_c.Y.name = TestName_selected


                End If
                If Test_parameter = "CMRR" Then
                    wf_port = (wf_s11 - wf_s12 - wf_s21 + wf_s22) / 2
                    Dim wf_port_sdd21 As New Waveform
                    wfCalculation.calc_RI_dB(wf_port, TestName_selected, wf_port_sdd21)

                    ' Reverses the order of the previous case, giving SDD minus SCD in dB.
                    wf_port_c = wf_port_sdd21 - wf_port_c
                    wf_port_c.Y.name = TestName_selected


                End If

            End If
            If Chart1.Series.Contains(Chart1.Series.FindByName(TestName_selected)) Then
                Chart1.Series(TestName_selected).Points.Clear()
            Else

                Chart1.Series.Add(TestName_selected)
                Chart1.Series(TestName_selected).ChartType = SeriesChartType.FastLine

            End If
            For i = 0 To wf_port_c.NumberPoints - 1
                ' X is multiplied by 1000 and rounded to 0.1 to match the MHz tooltip, for example
                ' a value of 1.5 plots at 1500.0.
                Chart1.Series(TestName_selected).Points.AddXY(Math.Round((wf_port_c.X.Start + wf_port_c.X.Delta * i) * 1000, 1), wf_port_c.Y.primaryData(i))
            Next
            Chart1.Series(TestName_selected).ToolTip = TestName_selected + "   #VALX{0}MHz,     #VALY{0.00}dB "


        End If

        ' Only reached on success; the early exits leave the label as it was.
        Prompt_Main.ForeColor = Color.Blue
        Prompt_Main.Text = "Measurement Completed."

    End Sub

    Private Sub Button_Clear1Series_Click(sender As Object, e As EventArgs) Handles Button_Clear1Series.Click
        ' Removes only the series for the currently selected test; other curves stay.
        If Chart1.Series.Contains(Chart1.Series.FindByName(TestName_selected)) Then
            Chart1.Series.Remove(Chart1.Series.FindByName(TestName_selected))
        End If

    End Sub

    Private Sub Button_ClearAllSeries_Click(sender As Object, e As EventArgs) Handles Button_ClearAllSeries.Click
        SetUpBasicCharts()
    End Sub

    ''' <summary>
    ''' Zooms the X axis by 1.2 per wheel notch, centred on the value under the mouse; the Y axis is
    ''' not changed.
    ''' </summary>
    Private Sub chart1_zoom(sender As Object, e As MouseEventArgs) Handles Chart1.MouseWheel
        Dim xmin As Double = -2
        Dim xmax As Double = 80000
        If Chart1.ChartAreas(0).AxisY.Minimum.ToString.ToUpper = "NAN" Then
            Exit Sub
        End If
        Dim x_zoom As Double

        ' Maps the pixel position linearly across the whole control width: for an axis of 0 to
        ' 1200 and a mouse at mid-width, x_zoom = 600.
        x_zoom = e.X * (Chart1.ChartAreas(0).AxisX.Maximum - Chart1.ChartAreas(0).AxisX.Minimum) / Chart1.Size.Width + Chart1.ChartAreas(0).AxisX.Minimum
        Dim zoom_factor As Single = 1.2
        Dim x_precision As Integer = 3
        Dim x_new_max As Single = 0
        Dim x_new_min As Single = 0

        Dim range_value As Single = 0
        If e.Delta > 0 Then
            ' Wheel up narrows the range; in the example above, 1200/1.2 = 1000 gives new limits
            ' 100 and 1100.
            range_value = (Chart1.ChartAreas(0).AxisX.Maximum - Chart1.ChartAreas(0).AxisX.Minimum) / zoom_factor

            x_new_max = Math.Round(x_zoom + range_value / 2, x_precision)
            x_new_min = Math.Round(x_zoom - range_value / 2, x_precision)
        Else
            ' Wheel down widens the range around the same point by the same factor.
            range_value = (Chart1.ChartAreas(0).AxisX.Maximum - Chart1.ChartAreas(0).AxisX.Minimum) * zoom_factor
            x_new_max = Math.Round(x_zoom + range_value / 2, x_precision)
            x_new_min = Math.Round(x_zoom - range_value / 2, x_precision)
        End If

        ' These clamps keep the view inside -2 to 80000 and stop either limit from crossing to the
        ' far end, with min at most 64000 and max at least -1.6.
        If x_new_max > xmax Then
            x_new_max = xmax
        End If
        If x_new_min < xmin Then
            x_new_min = xmin
        End If
        If x_new_min > xmax * 0.8 Then
            x_new_min = xmax * 0.8
        End If
        If x_new_max < xmin * 0.8 Then
            x_new_max = xmin * 0.8
        End If

        ' Adds label decimals as the visible span shrinks, from none at 10 or more down to three
        ' below 0.1.
        If x_new_max - x_new_min >= 10 Then
            Chart1.ChartAreas(0).AxisX.LabelStyle.Format = "{0}"

        ElseIf x_new_max - x_new_min >= 1 Then
            Chart1.ChartAreas(0).AxisX.LabelStyle.Format = "{0.0}"
        ElseIf x_new_max - x_new_min >= 0.1 Then
            Chart1.ChartAreas(0).AxisX.LabelStyle.Format = "{0.00}"

        Else
            Chart1.ChartAreas(0).AxisX.LabelStyle.Format = "{0.000}"

        End If
        ' New limits apply only when their ratio exceeds 1.02, for example 100 to 1100 with ratio
        ' 11; otherwise the old limits stay, but the interval lines below are still recomputed.
        If Math.Abs(x_new_max / x_new_min) > 1.02 Then
            Chart1.ChartAreas(0).AxisX.Maximum = x_new_max
            Chart1.ChartAreas(0).AxisX.Minimum = x_new_min
        End If

        ' Ten major intervals across the current span, with each one split into five minor grid
        ' steps.
        Chart1.ChartAreas(0).AxisX.Interval = (Chart1.ChartAreas(0).AxisX.Maximum - Chart1.ChartAreas(0).AxisX.Minimum) / 10
        Chart1.ChartAreas(0).AxisX.MinorGrid.Interval = (Chart1.ChartAreas(0).AxisX.Maximum - Chart1.ChartAreas(0).AxisX.Minimum) / 10 / 5

    End Sub


    Private Sub Chart1_Click(sender As Object, e As EventArgs) Handles Chart1.Click
        ' The chart must be clicked before saving, because this is the only place Chart_X gets a
        ' value.
        Chart_X = Chart1
    End Sub


    Private Sub Button_SaveFigure_Click(sender As Object, e As EventArgs) Handles Button_SaveFigure.Click
        Try
            Dim figure_name As String
            ' The name joins the test name and a timestamp whose format begins with an underscore,
            ' so the two parts are separated by two underscores.
            figure_name = "Test_Chart_" & TestName_selected & "_" & Format(DateTime.Now, "_yyyyMMdd_HHmmss") & ".png"
            ' Writes to the process's current working directory, which may not be the application
            ' folder.
            Dim path As String = Directory.GetCurrentDirectory() + "\"
            Dim full_name As String = path & figure_name
            ' Any failure here, such as a folder that cannot be written, is shown by the Catch.
            Chart_X.SaveImage(full_name, System.Drawing.Imaging.ImageFormat.Png)
            MsgBox("Figure Saved:" + Chr(13) + Chr(13) + full_name)
        Catch ex As Exception
            MsgBox("Figure Save ERROR!" + Chr(13) + Chr(13) + ex.Message)
        End Try


    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are released only on an explicit dispose, and the base form is
            ' always disposed through Finally.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


End Class
