' A Windows form that runs scheduled jobs from a timer and also lets the user start each job by
' hand. Load binds the server, database and path combo boxes and arms the timer at one minute. The
' toggle starts and stops that timer. Each tick compares the current HH:mm against the schedule
' text boxes and calls the matching job. The timer is stopped around each job and restarted
' afterwards. Load_Data builds the working tables and the result grid, either from configuration
' rows or as empty column layouts.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MonitorOC
    Inherits MetroFramework.Forms.MetroForm

    Dim fStyle() As FontStyle = New FontStyle() {FontStyle.Regular, FontStyle.Bold}
    ''' <summary>
    ''' Store table filled by Load_Data("H"), one row per configured store to monitor.
    ''' </summary>
    Dim dtTiendas As DataTable
    ''' <summary>
    ''' Empty table with the file and order columns, created by Load_Data("D").
    ''' </summary>
    Dim dtArchivos As DataTable
    Dim tgtDatabase As String

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    ' FORM UI ITEMS APPEARANCE AND BEHAVIOUR READ FROM THE Style PROPERTY OF THE FORM
    Private Sub MonitorOC_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        MTggMonitor.Style = Style
        MCBxDataServer.Style = Style
        OcPathCombo.Style = Style

        PaymentBreakdownBox.Style = Style
        FolderPathBox.Style = Style
        MtrProgBar.Style = Style
        MTxtSchedOC.Style = Style
        MTxtSchedFP.Style = Style

        MTxtRepANA.Style = Style
        MTxtDesglPag.Style = Style
    End Sub

    Public Sub MonitorOC_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Initialy monitor turn on and off to initialize the Monitoring as Sub
        ' so the first Monitor action don't have to wait for the full Interval completing to run
        MTggMonitor.Checked = True
        MTggMonitor.Checked = False
        t_Monitoring.Interval = 60000
        ' The toggle sequence above ends unchecked, so the timer stays stopped with the new
        ' interval until the user switches monitoring on.
        t_Monitoring.Stop()
        ' With an interval of 60000 ms, IntervalMin returns "1", so the label reads "Intervalo =
        ' (1) min".
        MLblInterval.Text = "Intervalo = (" & IntervalMin() & ") min"

        ' *** Add to Combo box the table id and name using the DataSource (no use of Items) 
        Dim DataServer As New Dictionary(Of String, String)()
        DataServer.Add("203.0.113.14", "203.0.113.14")
        DataServer.Add("192.168.1.202", "192.168.1.202")
        ' A BindingSource over a Dictionary exposes KeyValuePair items. That is why DisplayMember
        ' and ValueMember name the pair's Value and Key properties, and SelectedValue returns the
        ' key. Keys and values are identical here, so the shown text equals the selected value.
        MCBxDataServer.DataSource = New BindingSource(DataServer, Nothing)
        MCBxDataServer.DisplayMember = "Value"
        MCBxDataServer.ValueMember = "Key"

        Dim tgtDb As New Dictionary(Of String, String)
        tgtDb.Add("LANDADOR", "LANDADOR")
        tgtDb.Add("PRUMAR", "PRUMAR")
        MCBxDatabase.DataSource = New BindingSource(tgtDb, Nothing)
        MCBxDatabase.DisplayMember = "Value"
        MCBxDatabase.ValueMember = "Key"

        Dim RutaOC As New Dictionary(Of String, String)
        RutaOC.Add("C:\EdcConnect", "C:\EdcConnect")
        RutaOC.Add("\\192.168.1.104\EdcConnect", "\\192.168.1.104\EdcConnect")
        OcPathCombo.DataSource = New BindingSource(RutaOC, Nothing)
        OcPathCombo.DisplayMember = "Value"
        OcPathCombo.ValueMember = "Key"
        '*******************************************************************

        ' Focus in a button to avoid the selection of one combobox
        MTggMonitor.Select()

    End Sub

    ''' <summary>
    ''' Builds the store table, then the empty file table, then the empty result grid. Each call
    ''' catches its own errors, so a failure in one step still lets the next one run.
    ''' </summary>
    Public Sub InitForm()
        ' Tiendas que requieren monitoreo de entradas
        Load_Data("H")
        ' Archivos procesados anteriormente a los datos iniciales del dia
        Load_Data("D")
        Load_Data("M")
    End Sub

    Public Function IntervalMin() As String
        ' VB's "/" is floating-point division, so an interval of 90000 ms gives 1.5. CStr formats
        ' that number with the current culture's decimal separator.
        Return CStr(t_Monitoring.Interval / 1000 / 60)
    End Function

    Private Sub MTxtFP_ButtonClick(sender As Object, e As EventArgs) Handles FolderPathBox.ButtonClick
        SelectFolder(FolderPathBox, "Seleccionar Carpeta Base de Archivos de Resguardo")
    End Sub

    Sub SelectFolder(ByRef mtrTextObj As MetroFramework.Controls.MetroTextBox, strTitle As String)
        Dim PickFolder As New FolderBrowserDialog
        PickFolder.ShowNewFolderButton = False
        ' The dialog opens at the current box text, or at the MyComputer special folder path when
        ' the box is empty.
        PickFolder.SelectedPath = IIf(FolderPathBox.Text = "", Environment.GetFolderPath(Environment.SpecialFolder.MyComputer), FolderPathBox.Text)
        PickFolder.Description = strTitle
        If PickFolder.ShowDialog() = DialogResult.OK Then
            ' Only an OK result changes the text box; cancelling leaves the previous path in
            ' place.
            mtrTextObj.Text = PickFolder.SelectedPath
        End If
    End Sub

    Public Sub Load_Data(asType As String)
        Try
            If asType = "H" Then
                ' Only required MONITOR_OC rows are read. ULT_EJECUCION (20 blanks) and INF (0)
                ' are placeholder columns, to be filled in after the query.
                Dim strSQL = "select regla as CLAVE, descrip as TIENDA, space(20) as ULT_EJECUCION, 0 as INF," &
                             " valor as RUTA " &
                             "  from configuracion " &
                             " where tipo = 'DAT' and nombre = 'MONITOR_OC' and req = 1 order by 1"
                dtTiendas = DataTableSQL(strSQL, Nothing)
            ElseIf asType = "D" Then
                ' The condition 1 = 2 never matches, so the query returns the column layout with
                ' zero rows.
                Dim strSQL = "select regla as Archivo, regla as NumOC, convert(date, getdate()) as FechaOC, convert(date, getdate()) as FechaVenc " &
                              "  from configuracion " &
                              " where 1 = 2"
                dtArchivos = DataTableSQL(strSQL, Nothing)
            Else
                ' Also returns no rows. The space() widths only fix the column types and sizes for
                ' the grid.
                Dim strSQL = "select space(6) as CLAVE, descrip as TIENDA, descrip as ARCHIVO_INF, space(15) as NUM_OC, space(5) as ITEMS, space(15) as ABA, space(15) as VIN,  " &
                             "      space(18) as FECHA_OC, space(10) as FECHA_VENC " &
                             "  from configuracion " &
                             " where 1 = 2"
                ' The grid is drawn with the color of the form's current Style, which matches the
                ' colors the layout handler assigns to the other controls.
                TabularMetroGrid(MtrGrid3, strSQL, MetroFramework.Drawing.MetroPaint.GetStyleColor(Style), Nothing, Nothing, Nothing)
                MtrGrid3.AutoResizeColumns()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Load_Data")
        End Try
    End Sub

    Private Sub MetroToggle1_CheckedChanged(sender As Object, e As EventArgs) Handles MTggMonitor.CheckedChanged
        ' The label shows the action the next toggle press will perform, not the current state.
        If MTggMonitor.Checked = True Then
            t_Monitoring.Start()
            MLblMonitor.Text = "Detener"
        Else
            t_Monitoring.Stop()
            MLblMonitor.Text = "Iniciar"
        End If
    End Sub

    Private Sub MBtnExec_Click(sender As Object, e As EventArgs) Handles MBtnOC.Click
        ' The manual buttons pass the current time in the same HH:mm form the timer tick uses, so
        ' a job sees the same kind of time value either way.
        RefreshOrderGrid(Format(Now, "HH:mm"))
    End Sub

    Private Sub MBtnResgProv_Click(sender As Object, e As EventArgs) Handles MBtnResgProv.Click
        Carga_ResguardosProv(Format(Now, "HH:mm"))
    End Sub

    Private Sub MBtnInfResgFTP_Click(sender As Object, e As EventArgs) Handles MBtnInfResgFTP.Click
        Carga_InfResguardosFTP(Format(Now, "HH:mm"))
    End Sub

    Private Sub MBtnVentasMOD_Click(sender As Object, e As EventArgs) Handles MBtnVentasMOD.Click
        VentasDia("MOD")
    End Sub

    Private Sub MBtnVentasLGS_Click(sender As Object, e As EventArgs) Handles MBtnVentasLGS.Click
        VentasDia("LGS")
    End Sub

    Private Sub MBtnVentasAg_Click(sender As Object, e As EventArgs) Handles MBtnVentasAGE.Click
        VentasDia("AGE")
    End Sub

    Private Sub MBtnFactProvPag_Click(sender As Object, e As EventArgs) Handles MBtnFactProvPag.Click
        FacturasProv_Pag(Format(Now, "HH:mm"))
    End Sub

    Private Sub MBtnECommerce_Click(sender As Object, e As EventArgs) Handles MBtnEComm.Click
        VentasDia("ECOMM")
    End Sub

    Public Sub t_Monitoring_Tick(sender As Object, e As EventArgs) Handles t_Monitoring.Tick
        Dim Hora_Ejec As String
        Dim actionName As String

        ' HH is a 24-hour hour, so five past five in the afternoon gives "17:05".
        Hora_Ejec = Format(Now, "HH:mm")
        actionName = ""
        Try
            ' Sunday matches no case, so no scheduled job runs on Sundays.
            Select Case Today.DayOfWeek
                Case DayOfWeek.Monday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Thursday, DayOfWeek.Friday, DayOfWeek.Saturday
                    ' InStr is a substring test, so a schedule box may hold several times, for
                    ' example "09:00 13:00". Every minute that appears anywhere in the text
                    ' triggers the job. "And" evaluates both sides; the job is skipped when its
                    ' button is disabled.
                    If InStr(MTxtSchedOC.Text, Hora_Ejec) > 0 And MBtnOC.Enabled Then
                        ' Stopping and then restarting the timer resets its countdown, so the next
                        ' tick comes one full interval after the job ends.
                        t_Monitoring.Stop()
                        actionName = "Monitor_OC"
                        RefreshOrderGrid(Hora_Ejec)
                        t_Monitoring.Start()
                        WindowState = FormWindowState.Minimized
                    End If

                    'Generación de Resguardos
                    If InStr(MTxtSchedFP.Text, Hora_Ejec) > 0 Then
                        t_Monitoring.Stop()
                        ' Within this schedule, only 08:55 and 23:55 run a job. Any other time
                        ' listed in MTxtSchedFP just stops and restarts the timer and minimizes
                        ' the form.
                        If Hora_Ejec = "08:55" Then
                            If MBtnInfResgFTP.Enabled Then
                                actionName = "InfResguardosFTP"
                                Carga_InfResguardosFTP(Hora_Ejec)
                            End If
                        End If
                        If Hora_Ejec = "23:55" Then
                            If MBtnResgProv.Enabled Then
                                actionName = "ResguardosProv"
                                Carga_ResguardosProv(Hora_Ejec)
                            End If
                        End If
                        t_Monitoring.Start()
                        WindowState = FormWindowState.Minimized
                    End If

                    ' *** Reactivado 2023-02 para recuperar el IMCP al pagar las facturas
                    If InStr(MTxtSchedFPP.Text, Hora_Ejec) > 0 And MBtnFactProvPag.Enabled Then
                        t_Monitoring.Stop()
                        actionName = "FactProv_Pag"
                        FacturasProv_Pag(Hora_Ejec)
                        t_Monitoring.Start()
                        WindowState = FormWindowState.Minimized
                    End If

                    ' *** Reactivado 2023-06 para actualizar las ventas del dia para AGE y MOD
                    If InStr(MTxtSchedOV.Text, Hora_Ejec) > 0 Then
                        t_Monitoring.Stop()
                        actionName = "VentasDia"
                        ' "17:05" runs only the AGE sales. Any other time listed in MTxtSchedOV
                        ' runs LGS, then waits 15 seconds, then runs MOD.
                        Select Case Hora_Ejec
                            Case "17:05"
                                If MBtnVentasAGE.Enabled Then VentasDia("AGE")
                            Case Else
                                If MBtnVentasLGS.Enabled Then VentasDia("LGS")
                                ' Sleep blocks the form's thread for the whole 15 seconds, so the
                                ' UI does not respond during that wait.
                                Threading.Thread.Sleep(15000)
                                If MBtnVentasMOD.Enabled Then VentasDia("MOD")
                        End Select
                        t_Monitoring.Start()
                        WindowState = FormWindowState.Minimized
                    End If

                    '*******************************************Entra: Reportes ANA y DIGITAL solo cuando sean iniciadas
                    If InStr(MTxtSchedANA.Text, Hora_Ejec) > 0 And MBtnANA.Enabled Then
                        t_Monitoring.Stop()
                        actionName = "Reportes_ANA"
                        Reportes_ANA(Hora_Ejec)
                        t_Monitoring.Start()
                        WindowState = FormWindowState.Minimized
                    End If

                    'Carga los Desgloses de Dalvolio si estan disponibles
                    If InStr(MTxtDesglPag.Text, Hora_Ejec) > 0 And MBtnDesglPagos.Enabled Then
                        t_Monitoring.Stop()
                        actionName = "Desglose Pagos WM"
                        Desglose_PagosWM(Hora_Ejec)
                        t_Monitoring.Start()
                        WindowState = FormWindowState.Minimized
                    End If

                    ' Mid from position 4 takes the minutes: "15:00" gives "00", and Mid(…, 1, 2)
                    ' then gives "15". The ECOMM sales run at 10:00, 12:00 and 15:00 regardless of
                    ' the schedule boxes.
                    Select Case Mid(Hora_Ejec, 4)
                        Case "00"
                            Select Case Mid(Hora_Ejec, 1, 2)
                                Case "10", "12", "15"
                                    t_Monitoring.Stop()
                                    actionName = "VentasDia"
                                    If MBtnEComm.Enabled Then VentasDia("ECOMM")
                                    t_Monitoring.Start()
                                    WindowState = FormWindowState.Minimized
                            End Select
                    End Select
            End Select

        Catch ex As Exception
            ' An exception skips the Start that follows the job, so the timer is started again here
            ' while the switch is on; actionName names the last job reached.
            MessageBox.Show(ex.Message & " (" & Hora_Ejec & ")", "Monitoring.Tick() - " & actionName)
            If MTggMonitor.Checked Then t_Monitoring.Start()
        End Try

    End Sub

End Class
