Partial Class MonitorOC
    Inherits MetroFramework.Forms.MetroForm

    Friend WithEvents MLblInterval As MetroFramework.Controls.MetroLabel
    Friend WithEvents MetroLabel1 As MetroFramework.Controls.MetroLabel
    Friend WithEvents t_Monitoring As Timer
    Friend WithEvents MLblRows As MetroFramework.Controls.MetroLabel
    Friend WithEvents MLblLast As MetroFramework.Controls.MetroLabel
    Friend WithEvents MTxtSchedOC As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MBtnOC As MetroFramework.Controls.MetroButton
    Friend WithEvents MtrProgBar As MetroFramework.Controls.MetroProgressBar
    Friend WithEvents MetroLabel2 As MetroFramework.Controls.MetroLabel
    Friend WithEvents FolderPathBox As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MTxtSchedFP As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MBtnResgProv As MetroFramework.Controls.MetroButton
    Friend WithEvents MetroLabel4 As MetroFramework.Controls.MetroLabel
    Friend WithEvents OvStatusLabel As MetroFramework.Controls.MetroLabel
    Friend WithEvents MBtnVentasAGE As MetroFramework.Controls.MetroButton
    Friend WithEvents MTxtSchedOV As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MBtnVentasMOD As MetroFramework.Controls.MetroButton
    Friend WithEvents MBtnVentasLGS As MetroFramework.Controls.MetroButton
    Friend WithEvents MetroLabel7 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MTxtPathFPag As MetroFramework.Controls.MetroLabel
    Friend WithEvents MTxtSchedFPP As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MBtnFactProvPag As MetroFramework.Controls.MetroButton
    Friend WithEvents DTPReprocesaFP As DateTimePicker
    Friend WithEvents MetroLabel8 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MetroLabel9 As MetroFramework.Controls.MetroLabel
    Friend WithEvents DTPReprocesaFPPag As DateTimePicker
    Friend WithEvents MBtnInfResgFTP As MetroFramework.Controls.MetroButton
    Friend WithEvents MtrGrid3 As MetroFramework.Controls.MetroGrid
    Friend WithEvents MBtnEComm As MetroFramework.Controls.MetroButton
    Friend WithEvents MetroLabel16 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MBtnANA As MetroFramework.Controls.MetroButton
    Friend WithEvents MTxtRepANA As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MTxtSchedANA As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MTggMonitor As MetroFramework.Controls.MetroToggle
    Friend WithEvents MLblMonitor As MetroFramework.Controls.MetroLabel
    Friend WithEvents MLblDataServer As MetroFramework.Controls.MetroLabel
    Friend WithEvents MCBxDataServer As MetroFramework.Controls.MetroComboBox
    Friend WithEvents OcPathCombo As MetroFramework.Controls.MetroComboBox
    Friend WithEvents MetroLabel3 As MetroFramework.Controls.MetroLabel
    Friend WithEvents PaymentBreakdownBox As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MBtnDesglPagos As MetroFramework.Controls.MetroButton
    Friend WithEvents MTxtDesglPag As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MetroLabel6 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MCBxDatabase As MetroFramework.Controls.MetroComboBox
End Class
