Imports System.IO

''' <summary>
''' Drives the minute timer and its tick directly, with message boxes captured by Closing.
''' </summary>
Public Class MonitorTests

    <Fact>
    Public Sub TheToggleStartsAndStopsTheMinuteTimer()
        Using frm = NewWindow()
            Assert.False(frm.t_Monitoring.Enabled)
            frm.MTggMonitor.Checked = True
            Assert.True(frm.t_Monitoring.Enabled)
            ' The interval of 60000 ms is the one minute that the label reports as "(1) min".
            Assert.Equal(60000, frm.t_Monitoring.Interval)
            Assert.Equal("Detener", frm.MLblMonitor.Text)
            frm.MTggMonitor.Checked = False
            Assert.False(frm.t_Monitoring.Enabled)
            Assert.Equal("Iniciar", frm.MLblMonitor.Text)
        End Using
    End Sub

    ' The window with every schedule box empty but the one given, which holds this minute and the next.
    Private Shared Function Scheduled(server202 As Boolean, box As Func(Of Global.MonitorOC.MonitorOC, Control)) As Global.MonitorOC.MonitorOC
        Dim frm = NewWindow(server202)
        frm.OcPathCombo.SelectedIndex = 1
        For Each b In {frm.MTxtSchedOC, frm.MTxtSchedFP, frm.MTxtSchedFPP, frm.MTxtSchedOV, frm.MTxtSchedANA, frm.MTxtDesglPag}
            b.Text = ""
        Next
        ' Listing both this minute and the next keeps the job due even if the clock rolls over
        ' between this setup and the tick.
        box(frm).Text = Format(Now, "HH:mm") & ", " & Format(Now.AddMinutes(1), "HH:mm")
        Return frm
    End Function

    <Fact>
    Public Sub TheTickRunsTheScheduledJobWhenItsButtonIsEnabledAndMinimises()
        ' The expectations below flip on Sundays, when the scheduled jobs are expected not to run,
        ' so the test holds on any day.
        Dim runs As Boolean = Today.DayOfWeek <> DayOfWeek.Sunday
        Clear("landador.wm_aviso_pago", "datamart.configuracion")
        Dim sInbox As String = "/192.168.1.104/EdcConnect/JALVAVIA/REMADV/INF/"
        ' Emptying the inbox first leaves only the record written below, so the single
        ' wm_aviso_pago row checked later can only come from this file.
        For Each f In Directory.GetFiles(sInbox) : File.Delete(f) : Next
        Dim sFile As String = sInbox & Guid.NewGuid().ToString("N") & ".INF"
        File.WriteAllLines(sFile, {"CH-900&20261210&TRF&P1&750&MXN&R&P&FAC&D1&5&0&0&20261201&750&C&F&OC"})

        ' The button is disabled on the server ending in 202: nothing runs.
        Using frm = Scheduled(True, Function(f) f.MTxtDesglPag)
            frm.t_Monitoring_Tick(Nothing, EventArgs.Empty)
            Assert.Equal(FormWindowState.Normal, frm.WindowState)
            ' With server202 the file is still in place, so the disabled job did not touch the
            ' inbox.
            Assert.True(File.Exists(sFile))
        End Using

        Using frm = Scheduled(False, Function(f) f.MTxtDesglPag)
            ' An empty list means the tick raised no message box at all.
            Assert.Empty(Closing(Sub() frm.t_Monitoring_Tick(Nothing, EventArgs.Empty)))
            Assert.Equal(If(runs, 1, 0), Pg("select * from landador.wm_aviso_pago where num_comprob = 'CH-900'").Rows.Count)
            ' WaitFor pumps messages for up to 5 s while the window minimises after the job. On
            ' Sundays it must stay Normal for the whole 5 s to return False.
            Assert.Equal(runs, WaitFor(Function() frm.WindowState = FormWindowState.Minimized, 5))
        End Using

        ' A job that fails is shown with its name: here a chain whose folder is missing.
        Pg("insert into datamart.configuracion (tipo, nombre, regla, descrip, valor, req) values ('DAT', 'MONITOR_OC', 'WAL', 'Walmart', '\NoExiste', 1)")
        ' The WAL chain now points at a folder that does not exist, so the OC job fails when the
        ' tick runs it. Its message box is expected to name both the tick and the job.
        Using frm = Scheduled(False, Function(f) f.MTxtSchedOC)
            Dim shown = Closing(Sub() frm.t_Monitoring_Tick(Nothing, EventArgs.Empty))
            Assert.Equal(If(runs, 1, 0), shown.Count)
            If runs Then Assert.StartsWith("Monitoring.Tick() - Monitor_OC: ", shown(0))
        End Using
    End Sub

    <Fact>
    Public Sub MovingInTheGridShowsThePosition()
        Using frm = NewWindow()
            frm.TabularMetroGrid(frm.MtrGrid3, "select 1 as n union select 2 union select 3", Drawing.Color.Blue)
            ' Row index 1 is shown one-based as 2 of the 3 rows, each number padded with a leading
            ' space as asserted.
            frm.MtrGrid3.CurrentCell = frm.MtrGrid3.Item(0, 1)
            Assert.Equal(" 2 de  3", frm.MLblRows.Text)
        End Using
    End Sub

End Class
