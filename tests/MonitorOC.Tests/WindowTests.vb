''' <summary>
''' Opens the window without picking a server and checks the boxes it fills on start. It then
''' switches the data server both ways: the second entry enables the eight jobs and disables OC and
''' the payment breakdown, the first does the reverse. Finally it checks that choosing a database
''' updates tgtDatabase.
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub WindowFillsItsBoxesAndTheServerPicksTheJobs()
        Using frm As New Global.MonitorOC.MonitorOC()
            frm.Show()
            Application.DoEvents()
            Assert.Equal({"203.0.113.14", "192.168.1.202"}, frm.MCBxDataServer.Items.Cast(Of Object).Select(Function(i) i.Key.ToString))
            Assert.Equal({"LANDADOR", "PRUMAR"}, frm.MCBxDatabase.Items.Cast(Of Object).Select(Function(i) i.Key.ToString))
            Assert.Equal(2, frm.OcPathCombo.Items.Count)
            Assert.Equal("Intervalo = (1) min", frm.MLblInterval.Text)
            Assert.Equal("Iniciar", frm.MLblMonitor.Text)

            Dim jobs202 = {frm.MBtnResgProv, frm.MBtnInfResgFTP, frm.MBtnEComm, frm.MBtnVentasMOD, frm.MBtnVentasLGS, frm.MBtnVentasAGE, frm.MBtnFactProvPag, frm.MBtnANA}
            Dim jobsOther = {frm.MBtnOC, frm.MBtnDesglPagos}
            ' Visiting index 1 before 0 makes both checks follow an actual change of selection.
            For Each idx In {1, 0}
                frm.MCBxDataServer.SelectedIndex = idx
                Application.DoEvents()
                Assert.All(jobs202, Sub(b) Assert.Equal(idx = 1, b.Enabled))
                Assert.All(jobsOther, Sub(b) Assert.Equal(idx = 0, b.Enabled))
            Next

            ' Before any database is chosen, tgtDatabase already holds the first entry.
            Assert.Equal("LANDADOR", Field(frm, "tgtDatabase"))
            frm.MCBxDatabase.SelectedIndex = 1
            Assert.Equal("PRUMAR", Field(frm, "tgtDatabase"))
        End Using
    End Sub

End Class
