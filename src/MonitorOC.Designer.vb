Partial Class MonitorOC
    Inherits MetroFramework.Forms.MetroForm

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MonitorOC))
        Me.MLblInterval = New MetroFramework.Controls.MetroLabel()
        Me.MetroLabel1 = New MetroFramework.Controls.MetroLabel()
        Me.t_Monitoring = New System.Windows.Forms.Timer(Me.components)
        Me.MLblRows = New MetroFramework.Controls.MetroLabel()
        Me.MLblLast = New MetroFramework.Controls.MetroLabel()
        Me.MTxtSchedOC = New MetroFramework.Controls.MetroTextBox()
        Me.MBtnOC = New MetroFramework.Controls.MetroButton()
        Me.MtrProgBar = New MetroFramework.Controls.MetroProgressBar()
        Me.MetroLabel2 = New MetroFramework.Controls.MetroLabel()
        Me.FolderPathBox = New MetroFramework.Controls.MetroTextBox()
        Me.MTxtSchedFP = New MetroFramework.Controls.MetroTextBox()
        Me.MBtnResgProv = New MetroFramework.Controls.MetroButton()
        Me.MetroLabel4 = New MetroFramework.Controls.MetroLabel()
        Me.OvStatusLabel = New MetroFramework.Controls.MetroLabel()
        Me.MBtnVentasAGE = New MetroFramework.Controls.MetroButton()
        Me.MTxtSchedOV = New MetroFramework.Controls.MetroTextBox()
        Me.MBtnVentasMOD = New MetroFramework.Controls.MetroButton()
        Me.MBtnVentasLGS = New MetroFramework.Controls.MetroButton()
        Me.MetroLabel7 = New MetroFramework.Controls.MetroLabel()
        Me.MTxtPathFPag = New MetroFramework.Controls.MetroLabel()
        Me.MTxtSchedFPP = New MetroFramework.Controls.MetroTextBox()
        Me.MBtnFactProvPag = New MetroFramework.Controls.MetroButton()
        Me.DTPReprocesaFP = New System.Windows.Forms.DateTimePicker()
        Me.MetroLabel8 = New MetroFramework.Controls.MetroLabel()
        Me.MetroLabel9 = New MetroFramework.Controls.MetroLabel()
        Me.DTPReprocesaFPPag = New System.Windows.Forms.DateTimePicker()
        Me.MBtnInfResgFTP = New MetroFramework.Controls.MetroButton()
        Me.MtrGrid3 = New MetroFramework.Controls.MetroGrid()
        Me.MBtnEComm = New MetroFramework.Controls.MetroButton()
        Me.MetroLabel16 = New MetroFramework.Controls.MetroLabel()
        Me.MBtnANA = New MetroFramework.Controls.MetroButton()
        Me.MTxtRepANA = New MetroFramework.Controls.MetroTextBox()
        Me.MTxtSchedANA = New MetroFramework.Controls.MetroTextBox()
        Me.MTggMonitor = New MetroFramework.Controls.MetroToggle()
        Me.MLblMonitor = New MetroFramework.Controls.MetroLabel()
        Me.MLblDataServer = New MetroFramework.Controls.MetroLabel()
        Me.MCBxDataServer = New MetroFramework.Controls.MetroComboBox()
        Me.OcPathCombo = New MetroFramework.Controls.MetroComboBox()
        Me.MetroLabel3 = New MetroFramework.Controls.MetroLabel()
        Me.PaymentBreakdownBox = New MetroFramework.Controls.MetroTextBox()
        Me.MBtnDesglPagos = New MetroFramework.Controls.MetroButton()
        Me.MTxtDesglPag = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel6 = New MetroFramework.Controls.MetroLabel()
        Me.MCBxDatabase = New MetroFramework.Controls.MetroComboBox()
        CType(Me.MtrGrid3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MLblInterval
        '
        Me.MLblInterval.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MLblInterval.Location = New System.Drawing.Point(626, 74)
        Me.MLblInterval.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MLblInterval.Name = "MLblInterval"
        Me.MLblInterval.Size = New System.Drawing.Size(99, 14)
        Me.MLblInterval.TabIndex = 2
        Me.MLblInterval.Text = "Intervalo = (n) min"
        Me.MLblInterval.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MetroLabel1
        '
        Me.MetroLabel1.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel1.Location = New System.Drawing.Point(11, 107)
        Me.MetroLabel1.Name = "MetroLabel1"
        Me.MetroLabel1.Size = New System.Drawing.Size(90, 19)
        Me.MetroLabel1.TabIndex = 5
        Me.MetroLabel1.Text = "Ruta OC's"
        Me.MetroLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        't_Monitoring
        '
        Me.t_Monitoring.Interval = 1000
        '
        'MLblRows
        '
        Me.MLblRows.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MLblRows.Location = New System.Drawing.Point(925, 769)
        Me.MLblRows.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MLblRows.Name = "MLblRows"
        Me.MLblRows.Size = New System.Drawing.Size(82, 14)
        Me.MLblRows.TabIndex = 9
        Me.MLblRows.Text = "(m) de (n)"
        Me.MLblRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'MLblLast
        '
        Me.MLblLast.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MLblLast.Location = New System.Drawing.Point(753, 74)
        Me.MLblLast.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MLblLast.Name = "MLblLast"
        Me.MLblLast.Size = New System.Drawing.Size(137, 14)
        Me.MLblLast.TabIndex = 10
        Me.MLblLast.Text = "Ult. Ejec. = HH:mm"
        Me.MLblLast.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MTxtSchedOC
        '
        Me.MTxtSchedOC.BackColor = System.Drawing.Color.WhiteSmoke
        '
        '
        '
        Me.MTxtSchedOC.CustomButton.Image = Nothing
        Me.MTxtSchedOC.CustomButton.Location = New System.Drawing.Point(239, 2)
        Me.MTxtSchedOC.CustomButton.Name = ""
        Me.MTxtSchedOC.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.MTxtSchedOC.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MTxtSchedOC.CustomButton.TabIndex = 1
        Me.MTxtSchedOC.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MTxtSchedOC.CustomButton.UseSelectable = True
        Me.MTxtSchedOC.CustomButton.Visible = False
        Me.MTxtSchedOC.Lines = New String() {"06:57, 07:27, 07:57, 08:27, 08:57, 09:27, 09:57, 10:27, 10:57, 11:27, 11:57, 12:2" &
        "7, 12:57, 13:27, 13:57, 14:27, 15:27, 16:27"}
        Me.MTxtSchedOC.Location = New System.Drawing.Point(626, 103)
        Me.MTxtSchedOC.MaxLength = 32767
        Me.MTxtSchedOC.Name = "MTxtSchedOC"
        Me.MTxtSchedOC.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MTxtSchedOC.ReadOnly = True
        Me.MTxtSchedOC.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MTxtSchedOC.SelectedText = ""
        Me.MTxtSchedOC.SelectionLength = 0
        Me.MTxtSchedOC.SelectionStart = 0
        Me.MTxtSchedOC.ShortcutsEnabled = True
        Me.MTxtSchedOC.Size = New System.Drawing.Size(265, 28)
        Me.MTxtSchedOC.TabIndex = 15
        Me.MTxtSchedOC.Text = "06:57, 07:27, 07:57, 08:27, 08:57, 09:27, 09:57, 10:27, 10:57, 11:27, 11:57, 12:27" &
    ", 12:57, 13:27, 13:57, 14:27, 15:27, 16:27"
        Me.MTxtSchedOC.UseCustomBackColor = True
        Me.MTxtSchedOC.UseSelectable = True
        Me.MTxtSchedOC.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MTxtSchedOC.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MBtnOC
        '
        Me.MBtnOC.Enabled = False
        Me.MBtnOC.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnOC.Location = New System.Drawing.Point(898, 103)
        Me.MBtnOC.Name = "MBtnOC"
        Me.MBtnOC.Size = New System.Drawing.Size(152, 28)
        Me.MBtnOC.TabIndex = 3
        Me.MBtnOC.Text = "Carga OC"
        Me.MBtnOC.UseSelectable = True
        '
        'MtrProgBar
        '
        Me.MtrProgBar.Location = New System.Drawing.Point(626, 92)
        Me.MtrProgBar.Name = "MtrProgBar"
        Me.MtrProgBar.Size = New System.Drawing.Size(265, 7)
        Me.MtrProgBar.TabIndex = 20
        '
        'MetroLabel2
        '
        Me.MetroLabel2.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel2.Location = New System.Drawing.Point(11, 174)
        Me.MetroLabel2.Name = "MetroLabel2"
        Me.MetroLabel2.Size = New System.Drawing.Size(90, 19)
        Me.MetroLabel2.TabIndex = 22
        Me.MetroLabel2.Text = vbCrLf & "Prov"
        Me.MetroLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FolderPathBox
        '
        '
        '
        '
        Me.FolderPathBox.CustomButton.Image = Nothing
        Me.FolderPathBox.CustomButton.Location = New System.Drawing.Point(487, 2)
        Me.FolderPathBox.CustomButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.FolderPathBox.CustomButton.Name = ""
        Me.FolderPathBox.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.FolderPathBox.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.FolderPathBox.CustomButton.TabIndex = 1
        Me.FolderPathBox.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.FolderPathBox.CustomButton.UseSelectable = True
        Me.FolderPathBox.Lines = New String() {"\\192.168.1.194\Programs\CUSTOM\CrearCxP\Dalrirel 2019\Relacion FAC Resg\resguardos"}
        Me.FolderPathBox.Location = New System.Drawing.Point(104, 172)
        Me.FolderPathBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.FolderPathBox.MaxLength = 32767
        Me.FolderPathBox.Name = "MTxtFP"
        Me.FolderPathBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.FolderPathBox.ReadOnly = True
        Me.FolderPathBox.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.FolderPathBox.SelectedText = ""
        Me.FolderPathBox.SelectionLength = 0
        Me.FolderPathBox.SelectionStart = 0
        Me.FolderPathBox.ShortcutsEnabled = True
        Me.FolderPathBox.ShowButton = True
        Me.FolderPathBox.Size = New System.Drawing.Size(513, 28)
        Me.FolderPathBox.Style = MetroFramework.MetroColorStyle.Silver
        Me.FolderPathBox.TabIndex = 18
        Me.FolderPathBox.Tag = "\\192.168.1.194\Programs\CUSTOM\CrearCxP\Dalrirel 2019\Relacion FAC Resg\resguardos"
        Me.FolderPathBox.Text = "\\192.168.1.194\Programs\CUSTOM\CrearCxP\Dalrirel 2019\Relacion FAC Resg\resguardos"
        Me.FolderPathBox.UseSelectable = True
        Me.FolderPathBox.UseStyleColors = True
        Me.FolderPathBox.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.FolderPathBox.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MTxtSchedFP
        '
        Me.MTxtSchedFP.BackColor = System.Drawing.Color.WhiteSmoke
        '
        '
        '
        Me.MTxtSchedFP.CustomButton.Image = Nothing
        Me.MTxtSchedFP.CustomButton.Location = New System.Drawing.Point(59, 2)
        Me.MTxtSchedFP.CustomButton.Name = ""
        Me.MTxtSchedFP.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.MTxtSchedFP.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MTxtSchedFP.CustomButton.TabIndex = 1
        Me.MTxtSchedFP.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MTxtSchedFP.CustomButton.UseSelectable = True
        Me.MTxtSchedFP.CustomButton.Visible = False
        Me.MTxtSchedFP.Lines = New String() {"08:55, 23:55"}
        Me.MTxtSchedFP.Location = New System.Drawing.Point(626, 172)
        Me.MTxtSchedFP.MaxLength = 32767
        Me.MTxtSchedFP.Name = "MTxtSchedFP"
        Me.MTxtSchedFP.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MTxtSchedFP.ReadOnly = True
        Me.MTxtSchedFP.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MTxtSchedFP.SelectedText = ""
        Me.MTxtSchedFP.SelectionLength = 0
        Me.MTxtSchedFP.SelectionStart = 0
        Me.MTxtSchedFP.ShortcutsEnabled = True
        Me.MTxtSchedFP.Size = New System.Drawing.Size(85, 28)
        Me.MTxtSchedFP.TabIndex = 24
        Me.MTxtSchedFP.Text = "08:55, 23:55"
        Me.MTxtSchedFP.UseCustomBackColor = True
        Me.MTxtSchedFP.UseSelectable = True
        Me.MTxtSchedFP.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MTxtSchedFP.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MBtnResgProv
        '
        Me.MBtnResgProv.Enabled = False
        Me.MBtnResgProv.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnResgProv.Location = New System.Drawing.Point(977, 172)
        Me.MBtnResgProv.Name = "MBtnResgProv"
        Me.MBtnResgProv.Size = New System.Drawing.Size(73, 28)
        Me.MBtnResgProv.TabIndex = 5
        Me.MBtnResgProv.Text = "ResgProv"
        Me.MBtnResgProv.UseSelectable = True
        '
        'MetroLabel4
        '
        Me.MetroLabel4.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel4.Location = New System.Drawing.Point(11, 280)
        Me.MetroLabel4.Name = "MetroLabel4"
        Me.MetroLabel4.Size = New System.Drawing.Size(90, 19)
        Me.MetroLabel4.TabIndex = 26
        Me.MetroLabel4.Text = "Ventas x Agte"
        Me.MetroLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OvStatusLabel
        '
        Me.OvStatusLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OvStatusLabel.FontSize = MetroFramework.MetroLabelSize.Small
        Me.OvStatusLabel.FontWeight = MetroFramework.MetroLabelWeight.Regular
        Me.OvStatusLabel.Location = New System.Drawing.Point(104, 271)
        Me.OvStatusLabel.Name = "MLblOV"
        Me.OvStatusLabel.Size = New System.Drawing.Size(513, 28)
        Me.OvStatusLabel.TabIndex = 20
        Me.OvStatusLabel.Text = "Ordenes de Venta por Agente CC/MAY y Operaciones Canal MOD, LGS - (t-3) + ECOMM " &
    "(10-15)"
        '
        'MBtnVentasAGE
        '
        Me.MBtnVentasAGE.Enabled = False
        Me.MBtnVentasAGE.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnVentasAGE.Location = New System.Drawing.Point(1002, 271)
        Me.MBtnVentasAGE.Name = "MBtnVentasAGE"
        Me.MBtnVentasAGE.Size = New System.Drawing.Size(46, 28)
        Me.MBtnVentasAGE.TabIndex = 11
        Me.MBtnVentasAGE.Text = "AGE*"
        Me.MBtnVentasAGE.UseSelectable = True
        '
        'MTxtSchedOV
        '
        Me.MTxtSchedOV.BackColor = System.Drawing.Color.WhiteSmoke
        '
        '
        '
        Me.MTxtSchedOV.CustomButton.Image = Nothing
        Me.MTxtSchedOV.CustomButton.Location = New System.Drawing.Point(175, 2)
        Me.MTxtSchedOV.CustomButton.Name = ""
        Me.MTxtSchedOV.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.MTxtSchedOV.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MTxtSchedOV.CustomButton.TabIndex = 1
        Me.MTxtSchedOV.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MTxtSchedOV.CustomButton.UseSelectable = True
        Me.MTxtSchedOV.CustomButton.Visible = False
        Me.MTxtSchedOV.Lines = New String() {"15:05, 17:05*"}
        Me.MTxtSchedOV.Location = New System.Drawing.Point(623, 272)
        Me.MTxtSchedOV.MaxLength = 32767
        Me.MTxtSchedOV.Name = "MTxtSchedOV"
        Me.MTxtSchedOV.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MTxtSchedOV.ReadOnly = True
        Me.MTxtSchedOV.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MTxtSchedOV.SelectedText = ""
        Me.MTxtSchedOV.SelectionLength = 0
        Me.MTxtSchedOV.SelectionStart = 0
        Me.MTxtSchedOV.ShortcutsEnabled = True
        Me.MTxtSchedOV.Size = New System.Drawing.Size(201, 28)
        Me.MTxtSchedOV.TabIndex = 29
        Me.MTxtSchedOV.Text = "15:05, 17:05*"
        Me.MTxtSchedOV.UseCustomBackColor = True
        Me.MTxtSchedOV.UseSelectable = True
        Me.MTxtSchedOV.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MTxtSchedOV.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MBtnVentasMOD
        '
        Me.MBtnVentasMOD.Enabled = False
        Me.MBtnVentasMOD.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnVentasMOD.Location = New System.Drawing.Point(898, 271)
        Me.MBtnVentasMOD.Name = "MBtnVentasMOD"
        Me.MBtnVentasMOD.Size = New System.Drawing.Size(46, 28)
        Me.MBtnVentasMOD.TabIndex = 9
        Me.MBtnVentasMOD.Text = "MOD"
        Me.MBtnVentasMOD.UseSelectable = True
        '
        'MBtnVentasLGS
        '
        Me.MBtnVentasLGS.Enabled = False
        Me.MBtnVentasLGS.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnVentasLGS.Location = New System.Drawing.Point(950, 271)
        Me.MBtnVentasLGS.Name = "MBtnVentasLGS"
        Me.MBtnVentasLGS.Size = New System.Drawing.Size(46, 28)
        Me.MBtnVentasLGS.TabIndex = 10
        Me.MBtnVentasLGS.Text = "LGS"
        Me.MBtnVentasLGS.UseSelectable = True
        '
        'MetroLabel7
        '
        Me.MetroLabel7.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel7.Location = New System.Drawing.Point(11, 208)
        Me.MetroLabel7.Name = "MetroLabel7"
        Me.MetroLabel7.Size = New System.Drawing.Size(90, 19)
        Me.MetroLabel7.TabIndex = 36
        Me.MetroLabel7.Text = "FactProv Pag"
        Me.MetroLabel7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MTxtPathFPag
        '
        Me.MTxtPathFPag.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MTxtPathFPag.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MTxtPathFPag.FontWeight = MetroFramework.MetroLabelWeight.Regular
        Me.MTxtPathFPag.Location = New System.Drawing.Point(104, 205)
        Me.MTxtPathFPag.Name = "MTxtPathFPag"
        Me.MTxtPathFPag.Size = New System.Drawing.Size(513, 28)
        Me.MTxtPathFPag.TabIndex = 21
        Me.MTxtPathFPag.Text = "\\192.168.1.104\F\Beldavan 2020\FacturasProv_Pagadas"
        '
        'MTxtSchedFPP
        '
        Me.MTxtSchedFPP.BackColor = System.Drawing.Color.WhiteSmoke
        '
        '
        '
        Me.MTxtSchedFPP.CustomButton.Image = Nothing
        Me.MTxtSchedFPP.CustomButton.Location = New System.Drawing.Point(59, 2)
        Me.MTxtSchedFPP.CustomButton.Name = ""
        Me.MTxtSchedFPP.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.MTxtSchedFPP.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MTxtSchedFPP.CustomButton.TabIndex = 1
        Me.MTxtSchedFPP.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MTxtSchedFPP.CustomButton.UseSelectable = True
        Me.MTxtSchedFPP.CustomButton.Visible = False
        Me.MTxtSchedFPP.Lines = New String() {"22:05"}
        Me.MTxtSchedFPP.Location = New System.Drawing.Point(626, 205)
        Me.MTxtSchedFPP.MaxLength = 32767
        Me.MTxtSchedFPP.Name = "MTxtSchedFPP"
        Me.MTxtSchedFPP.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MTxtSchedFPP.ReadOnly = True
        Me.MTxtSchedFPP.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MTxtSchedFPP.SelectedText = ""
        Me.MTxtSchedFPP.SelectionLength = 0
        Me.MTxtSchedFPP.SelectionStart = 0
        Me.MTxtSchedFPP.ShortcutsEnabled = True
        Me.MTxtSchedFPP.Size = New System.Drawing.Size(85, 28)
        Me.MTxtSchedFPP.TabIndex = 38
        Me.MTxtSchedFPP.Text = "22:05"
        Me.MTxtSchedFPP.UseCustomBackColor = True
        Me.MTxtSchedFPP.UseSelectable = True
        Me.MTxtSchedFPP.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MTxtSchedFPP.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MBtnFactProvPag
        '
        Me.MBtnFactProvPag.Enabled = False
        Me.MBtnFactProvPag.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnFactProvPag.Location = New System.Drawing.Point(898, 205)
        Me.MBtnFactProvPag.Name = "MBtnFactProvPag"
        Me.MBtnFactProvPag.Size = New System.Drawing.Size(152, 28)
        Me.MBtnFactProvPag.TabIndex = 12
        Me.MBtnFactProvPag.Text = "FactProv Pag."
        Me.MBtnFactProvPag.UseSelectable = True
        '
        'DTPReprocesaFP
        '
        Me.DTPReprocesaFP.CalendarFont = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPReprocesaFP.Checked = False
        Me.DTPReprocesaFP.CustomFormat = "yyyy-MM-dd"
        Me.DTPReprocesaFP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPReprocesaFP.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTPReprocesaFP.Location = New System.Drawing.Point(775, 175)
        Me.DTPReprocesaFP.Name = "DTPReprocesaFP"
        Me.DTPReprocesaFP.ShowCheckBox = True
        Me.DTPReprocesaFP.Size = New System.Drawing.Size(115, 23)
        Me.DTPReprocesaFP.TabIndex = 15
        '
        'MetroLabel8
        '
        Me.MetroLabel8.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel8.Location = New System.Drawing.Point(719, 176)
        Me.MetroLabel8.Name = "MetroLabel8"
        Me.MetroLabel8.Size = New System.Drawing.Size(53, 19)
        Me.MetroLabel8.TabIndex = 14
        Me.MetroLabel8.Text = "Manual"
        Me.MetroLabel8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MetroLabel9
        '
        Me.MetroLabel9.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel9.Location = New System.Drawing.Point(719, 208)
        Me.MetroLabel9.Name = "MetroLabel9"
        Me.MetroLabel9.Size = New System.Drawing.Size(53, 19)
        Me.MetroLabel9.TabIndex = 16
        Me.MetroLabel9.Text = "Manual"
        Me.MetroLabel9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DTPReprocesaFPPag
        '
        Me.DTPReprocesaFPPag.CalendarFont = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPReprocesaFPPag.Checked = False
        Me.DTPReprocesaFPPag.CustomFormat = "yyyy-MM-dd"
        Me.DTPReprocesaFPPag.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DTPReprocesaFPPag.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTPReprocesaFPPag.Location = New System.Drawing.Point(775, 207)
        Me.DTPReprocesaFPPag.Name = "DTPReprocesaFPPag"
        Me.DTPReprocesaFPPag.ShowCheckBox = True
        Me.DTPReprocesaFPPag.Size = New System.Drawing.Size(115, 23)
        Me.DTPReprocesaFPPag.TabIndex = 17
        '
        'MBtnInfResgFTP
        '
        Me.MBtnInfResgFTP.Enabled = False
        Me.MBtnInfResgFTP.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnInfResgFTP.Location = New System.Drawing.Point(898, 172)
        Me.MBtnInfResgFTP.Name = "MBtnInfResgFTP"
        Me.MBtnInfResgFTP.Size = New System.Drawing.Size(73, 28)
        Me.MBtnInfResgFTP.TabIndex = 4
        Me.MBtnInfResgFTP.Text = "UploadFTP"
        Me.MBtnInfResgFTP.UseSelectable = True
        '
        'MtrGrid3
        '
        Me.MtrGrid3.AllowUserToResizeRows = False
        Me.MtrGrid3.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.MtrGrid3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MtrGrid3.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.MtrGrid3.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(247, Byte), Integer))
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MtrGrid3.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.MtrGrid3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(136, Byte), Integer))
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(247, Byte), Integer))
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MtrGrid3.DefaultCellStyle = DataGridViewCellStyle9
        Me.MtrGrid3.EnableHeadersVisualStyles = False
        Me.MtrGrid3.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.MtrGrid3.GridColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MtrGrid3.Location = New System.Drawing.Point(19, 308)
        Me.MtrGrid3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MtrGrid3.Name = "MtrGrid3"
        Me.MtrGrid3.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(247, Byte), Integer))
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MtrGrid3.RowHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.MtrGrid3.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.MtrGrid3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.MtrGrid3.Size = New System.Drawing.Size(1031, 372)
        Me.MtrGrid3.TabIndex = 14
        Me.MtrGrid3.UseCustomBackColor = True
        '
        'MBtnEComm
        '
        Me.MBtnEComm.FontSize = MetroFramework.MetroButtonSize.Medium
        Me.MBtnEComm.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnEComm.Location = New System.Drawing.Point(833, 272)
        Me.MBtnEComm.Name = "MBtnEComm"
        Me.MBtnEComm.Size = New System.Drawing.Size(58, 28)
        Me.MBtnEComm.TabIndex = 8
        Me.MBtnEComm.Text = "EComm°"
        Me.MBtnEComm.UseSelectable = True
        '
        'MetroLabel16
        '
        Me.MetroLabel16.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel16.Location = New System.Drawing.Point(11, 242)
        Me.MetroLabel16.Name = "MetroLabel16"
        Me.MetroLabel16.Size = New System.Drawing.Size(90, 19)
        Me.MetroLabel16.TabIndex = 52
        Me.MetroLabel16.Text = "Archivos ANA"
        Me.MetroLabel16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MBtnANA
        '
        Me.MBtnANA.Enabled = False
        Me.MBtnANA.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnANA.Location = New System.Drawing.Point(898, 238)
        Me.MBtnANA.Name = "MBtnANA"
        Me.MBtnANA.Size = New System.Drawing.Size(152, 28)
        Me.MBtnANA.TabIndex = 13
        Me.MBtnANA.Text = "Archivos ANA"
        Me.MBtnANA.UseSelectable = True
        '
        'MTxtRepANA
        '
        '
        '
        '
        Me.MTxtRepANA.CustomButton.Image = Nothing
        Me.MTxtRepANA.CustomButton.Location = New System.Drawing.Point(487, 2)
        Me.MTxtRepANA.CustomButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MTxtRepANA.CustomButton.Name = ""
        Me.MTxtRepANA.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.MTxtRepANA.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MTxtRepANA.CustomButton.TabIndex = 1
        Me.MTxtRepANA.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MTxtRepANA.CustomButton.UseSelectable = True
        Me.MTxtRepANA.Lines = New String() {"\\192.168.1.104\F\Beldavan 2020\Compras\Reportes ANA"}
        Me.MTxtRepANA.Location = New System.Drawing.Point(104, 238)
        Me.MTxtRepANA.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MTxtRepANA.MaxLength = 32767
        Me.MTxtRepANA.Name = "MTxtRepANA"
        Me.MTxtRepANA.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MTxtRepANA.ReadOnly = True
        Me.MTxtRepANA.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MTxtRepANA.SelectedText = ""
        Me.MTxtRepANA.SelectionLength = 0
        Me.MTxtRepANA.SelectionStart = 0
        Me.MTxtRepANA.ShortcutsEnabled = True
        Me.MTxtRepANA.ShowButton = True
        Me.MTxtRepANA.Size = New System.Drawing.Size(513, 28)
        Me.MTxtRepANA.Style = MetroFramework.MetroColorStyle.Silver
        Me.MTxtRepANA.TabIndex = 56
        Me.MTxtRepANA.Tag = "\\192.168.1.104\F\Beldavan 2020\Compras\Reportes ANA"
        Me.MTxtRepANA.Text = "\\192.168.1.104\F\Beldavan 2020\Compras\Reportes ANA"
        Me.MTxtRepANA.UseSelectable = True
        Me.MTxtRepANA.UseStyleColors = True
        Me.MTxtRepANA.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MTxtRepANA.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MTxtSchedANA
        '
        Me.MTxtSchedANA.BackColor = System.Drawing.Color.WhiteSmoke
        '
        '
        '
        Me.MTxtSchedANA.CustomButton.Image = Nothing
        Me.MTxtSchedANA.CustomButton.Location = New System.Drawing.Point(59, 2)
        Me.MTxtSchedANA.CustomButton.Name = ""
        Me.MTxtSchedANA.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.MTxtSchedANA.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MTxtSchedANA.CustomButton.TabIndex = 1
        Me.MTxtSchedANA.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MTxtSchedANA.CustomButton.UseSelectable = True
        Me.MTxtSchedANA.CustomButton.Visible = False
        Me.MTxtSchedANA.Lines = New String() {"10:00"}
        Me.MTxtSchedANA.Location = New System.Drawing.Point(626, 238)
        Me.MTxtSchedANA.MaxLength = 32767
        Me.MTxtSchedANA.Name = "MTxtSchedANA"
        Me.MTxtSchedANA.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MTxtSchedANA.ReadOnly = True
        Me.MTxtSchedANA.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MTxtSchedANA.SelectedText = ""
        Me.MTxtSchedANA.SelectionLength = 0
        Me.MTxtSchedANA.SelectionStart = 0
        Me.MTxtSchedANA.ShortcutsEnabled = True
        Me.MTxtSchedANA.Size = New System.Drawing.Size(85, 28)
        Me.MTxtSchedANA.TabIndex = 57
        Me.MTxtSchedANA.Text = "10:00"
        Me.MTxtSchedANA.UseCustomBackColor = True
        Me.MTxtSchedANA.UseSelectable = True
        Me.MTxtSchedANA.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MTxtSchedANA.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MTggMonitor
        '
        Me.MTggMonitor.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.MTggMonitor.Location = New System.Drawing.Point(970, 68)
        Me.MTggMonitor.Name = "MTggMonitor"
        Me.MTggMonitor.Size = New System.Drawing.Size(80, 24)
        Me.MTggMonitor.TabIndex = 0
        Me.MTggMonitor.Text = "Off"
        Me.MTggMonitor.UseSelectable = True
        '
        'MLblMonitor
        '
        Me.MLblMonitor.Location = New System.Drawing.Point(935, 64)
        Me.MLblMonitor.Name = "MLblMonitor"
        Me.MLblMonitor.Size = New System.Drawing.Size(62, 29)
        Me.MLblMonitor.TabIndex = 59
        Me.MLblMonitor.Text = "Iniciar"
        Me.MLblMonitor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MLblDataServer
        '
        Me.MLblDataServer.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MLblDataServer.Location = New System.Drawing.Point(11, 73)
        Me.MLblDataServer.Name = "MLblDataServer"
        Me.MLblDataServer.Size = New System.Drawing.Size(90, 19)
        Me.MLblDataServer.TabIndex = 65
        Me.MLblDataServer.Text = "DataServer"
        Me.MLblDataServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MCBxDataServer
        '
        Me.MCBxDataServer.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.MCBxDataServer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MCBxDataServer.FontWeight = MetroFramework.MetroComboBoxWeight.Bold
        Me.MCBxDataServer.FormattingEnabled = True
        Me.MCBxDataServer.ItemHeight = 23
        Me.MCBxDataServer.Location = New System.Drawing.Point(104, 68)
        Me.MCBxDataServer.Name = "MCBxDataServer"
        Me.MCBxDataServer.Size = New System.Drawing.Size(188, 29)
        Me.MCBxDataServer.TabIndex = 1
        Me.MCBxDataServer.UseCustomBackColor = True
        Me.MCBxDataServer.UseSelectable = True
        '
        'OcPathCombo
        '
        Me.OcPathCombo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.OcPathCombo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OcPathCombo.FontWeight = MetroFramework.MetroComboBoxWeight.Bold
        Me.OcPathCombo.FormattingEnabled = True
        Me.OcPathCombo.ItemHeight = 23
        Me.OcPathCombo.Location = New System.Drawing.Point(104, 103)
        Me.OcPathCombo.Name = "MCBxRutaOC"
        Me.OcPathCombo.Size = New System.Drawing.Size(513, 29)
        Me.OcPathCombo.TabIndex = 2
        Me.OcPathCombo.UseCustomBackColor = True
        Me.OcPathCombo.UseSelectable = True
        '
        'MetroLabel3
        '
        Me.MetroLabel3.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel3.Location = New System.Drawing.Point(11, 141)
        Me.MetroLabel3.Name = "MetroLabel3"
        Me.MetroLabel3.Size = New System.Drawing.Size(90, 19)
        Me.MetroLabel3.TabIndex = 66
        Me.MetroLabel3.Text = "Desgl. Pagos"
        Me.MetroLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PaymentBreakdownBox
        '
        '
        '
        '
        Me.PaymentBreakdownBox.CustomButton.Image = Nothing
        Me.PaymentBreakdownBox.CustomButton.Location = New System.Drawing.Point(487, 2)
        Me.PaymentBreakdownBox.CustomButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PaymentBreakdownBox.CustomButton.Name = ""
        Me.PaymentBreakdownBox.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.PaymentBreakdownBox.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.PaymentBreakdownBox.CustomButton.TabIndex = 1
        Me.PaymentBreakdownBox.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.PaymentBreakdownBox.CustomButton.UseSelectable = True
        Me.PaymentBreakdownBox.Lines = New String() {"\JALVAVIA\REMADV\INF"}
        Me.PaymentBreakdownBox.Location = New System.Drawing.Point(104, 138)
        Me.PaymentBreakdownBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PaymentBreakdownBox.MaxLength = 32767
        Me.PaymentBreakdownBox.Name = "MCBxDesglPagos"
        Me.PaymentBreakdownBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.PaymentBreakdownBox.ReadOnly = True
        Me.PaymentBreakdownBox.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.PaymentBreakdownBox.SelectedText = ""
        Me.PaymentBreakdownBox.SelectionLength = 0
        Me.PaymentBreakdownBox.SelectionStart = 0
        Me.PaymentBreakdownBox.ShortcutsEnabled = True
        Me.PaymentBreakdownBox.ShowButton = True
        Me.PaymentBreakdownBox.Size = New System.Drawing.Size(513, 28)
        Me.PaymentBreakdownBox.Style = MetroFramework.MetroColorStyle.Silver
        Me.PaymentBreakdownBox.TabIndex = 67
        Me.PaymentBreakdownBox.Tag = "\JALVAVIA\REMADV\INF"
        Me.PaymentBreakdownBox.Text = "\JALVAVIA\REMADV\INF"
        Me.PaymentBreakdownBox.UseSelectable = True
        Me.PaymentBreakdownBox.UseStyleColors = True
        Me.PaymentBreakdownBox.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.PaymentBreakdownBox.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MBtnDesglPagos
        '
        Me.MBtnDesglPagos.Enabled = False
        Me.MBtnDesglPagos.FontWeight = MetroFramework.MetroButtonWeight.Regular
        Me.MBtnDesglPagos.Location = New System.Drawing.Point(898, 138)
        Me.MBtnDesglPagos.Name = "MBtnDesglPagos"
        Me.MBtnDesglPagos.Size = New System.Drawing.Size(152, 28)
        Me.MBtnDesglPagos.TabIndex = 68
        Me.MBtnDesglPagos.Text = "Desglose Pagos WM"
        Me.MBtnDesglPagos.UseSelectable = True
        '
        'MTxtDesglPag
        '
        Me.MTxtDesglPag.BackColor = System.Drawing.Color.WhiteSmoke
        '
        '
        '
        Me.MTxtDesglPag.CustomButton.Image = Nothing
        Me.MTxtDesglPag.CustomButton.Location = New System.Drawing.Point(59, 2)
        Me.MTxtDesglPag.CustomButton.Name = ""
        Me.MTxtDesglPag.CustomButton.Size = New System.Drawing.Size(23, 23)
        Me.MTxtDesglPag.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MTxtDesglPag.CustomButton.TabIndex = 1
        Me.MTxtDesglPag.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MTxtDesglPag.CustomButton.UseSelectable = True
        Me.MTxtDesglPag.CustomButton.Visible = False
        Me.MTxtDesglPag.Lines = New String() {"08:35"}
        Me.MTxtDesglPag.Location = New System.Drawing.Point(626, 139)
        Me.MTxtDesglPag.MaxLength = 32767
        Me.MTxtDesglPag.Name = "MTxtDesglPag"
        Me.MTxtDesglPag.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MTxtDesglPag.ReadOnly = True
        Me.MTxtDesglPag.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MTxtDesglPag.SelectedText = ""
        Me.MTxtDesglPag.SelectionLength = 0
        Me.MTxtDesglPag.SelectionStart = 0
        Me.MTxtDesglPag.ShortcutsEnabled = True
        Me.MTxtDesglPag.Size = New System.Drawing.Size(85, 28)
        Me.MTxtDesglPag.TabIndex = 69
        Me.MTxtDesglPag.Text = "08:35"
        Me.MTxtDesglPag.UseCustomBackColor = True
        Me.MTxtDesglPag.UseSelectable = True
        Me.MTxtDesglPag.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MTxtDesglPag.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MetroLabel6
        '
        Me.MetroLabel6.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel6.Location = New System.Drawing.Point(331, 73)
        Me.MetroLabel6.Name = "MetroLabel6"
        Me.MetroLabel6.Size = New System.Drawing.Size(90, 19)
        Me.MetroLabel6.TabIndex = 70
        Me.MetroLabel6.Text = "Database"
        Me.MetroLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MCBxDatabase
        '
        Me.MCBxDatabase.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.MCBxDatabase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MCBxDatabase.FontWeight = MetroFramework.MetroComboBoxWeight.Bold
        Me.MCBxDatabase.FormattingEnabled = True
        Me.MCBxDatabase.ItemHeight = 23
        Me.MCBxDatabase.Items.AddRange(New Object() {"MARCOM", "PRUMAR"})
        Me.MCBxDatabase.Location = New System.Drawing.Point(429, 68)
        Me.MCBxDatabase.Name = "MCBxDatabase"
        Me.MCBxDatabase.Size = New System.Drawing.Size(188, 29)
        Me.MCBxDatabase.TabIndex = 71
        Me.MCBxDatabase.UseCustomBackColor = True
        Me.MCBxDatabase.UseSelectable = True
        '
        'MonitorOC
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BorderStyle = MetroFramework.Forms.MetroFormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(1066, 694)
        Me.Controls.Add(Me.MCBxDatabase)
        Me.Controls.Add(Me.MetroLabel6)
        Me.Controls.Add(Me.MTxtDesglPag)
        Me.Controls.Add(Me.MBtnDesglPagos)
        Me.Controls.Add(Me.PaymentBreakdownBox)
        Me.Controls.Add(Me.MetroLabel3)
        Me.Controls.Add(Me.OcPathCombo)
        Me.Controls.Add(Me.MCBxDataServer)
        Me.Controls.Add(Me.MLblDataServer)
        Me.Controls.Add(Me.MLblMonitor)
        Me.Controls.Add(Me.MTggMonitor)
        Me.Controls.Add(Me.MTxtSchedANA)
        Me.Controls.Add(Me.MTxtRepANA)
        Me.Controls.Add(Me.MBtnANA)
        Me.Controls.Add(Me.MetroLabel16)
        Me.Controls.Add(Me.MBtnEComm)
        Me.Controls.Add(Me.MBtnInfResgFTP)
        Me.Controls.Add(Me.MetroLabel9)
        Me.Controls.Add(Me.DTPReprocesaFPPag)
        Me.Controls.Add(Me.MetroLabel8)
        Me.Controls.Add(Me.DTPReprocesaFP)
        Me.Controls.Add(Me.MBtnFactProvPag)
        Me.Controls.Add(Me.MTxtSchedFPP)
        Me.Controls.Add(Me.MTxtPathFPag)
        Me.Controls.Add(Me.MetroLabel7)
        Me.Controls.Add(Me.MBtnVentasLGS)
        Me.Controls.Add(Me.MBtnVentasMOD)
        Me.Controls.Add(Me.MTxtSchedOV)
        Me.Controls.Add(Me.MBtnVentasAGE)
        Me.Controls.Add(Me.OvStatusLabel)
        Me.Controls.Add(Me.MetroLabel4)
        Me.Controls.Add(Me.MBtnResgProv)
        Me.Controls.Add(Me.MTxtSchedFP)
        Me.Controls.Add(Me.FolderPathBox)
        Me.Controls.Add(Me.MetroLabel2)
        Me.Controls.Add(Me.MtrProgBar)
        Me.Controls.Add(Me.MBtnOC)
        Me.Controls.Add(Me.MTxtSchedOC)
        Me.Controls.Add(Me.MtrGrid3)
        Me.Controls.Add(Me.MLblLast)
        Me.Controls.Add(Me.MLblRows)
        Me.Controls.Add(Me.MetroLabel1)
        Me.Controls.Add(Me.MLblInterval)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "MonitorOC"
        Me.Padding = New System.Windows.Forms.Padding(27, 92, 27, 31)
        Me.Resizable = False
        Me.ShadowType = MetroFramework.Forms.MetroFormShadowType.AeroShadow
        Me.Style = MetroFramework.MetroColorStyle.Orange
        Me.Text = "Procesos Automáticos (Maq. Virtual) - V3.24"
        CType(Me.MtrGrid3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
