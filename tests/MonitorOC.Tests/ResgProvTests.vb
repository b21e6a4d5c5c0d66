Imports System.IO

''' <summary>
''' Runs the supplier-file job against the FTP folder and checks what lands in prov_fact_resg,
''' bitacora, the custody folder, the grid and the mail.
''' </summary>
Public Class ResgProvTests

    ''' <summary>
    ''' Folder where each day's inf_proveedores-&lt;date&gt;.csv is written for the job to pick up.
    ''' </summary>
    Private Const FtpSupplier As String = "/tmp/monitoroc-ftp/ftpuser@supplier.example/resguardos/"
    ''' <summary>
    ''' The job leaves an undated inf_proveedores.csv here. The dated copy is deleted before every
    ''' run so that a copy left by an earlier run cannot affect this one.
    ''' </summary>
    Private Const Custody As String = "/192.168.1.194/Programs/CUSTOM/CrearCxP/Dalrirel 2019/Relacion FAC Resg/resguardos/"

    ''' <summary>
    ''' Resets mail, log and configuration, writes the csv for sDate, and seeds one EML account for
    ''' MONITOR_FACTPROV. If a manual date is given, it ticks the date picker first. The window is
    ''' returned still open, so callers wrap it in Using.
    ''' </summary>
    Private Function RunResgProv(sDate As String, lines As String(), Optional manual As Date? = Nothing) As Global.MonitorOC.MonitorOC
        ClearMail()
        Clear("datamart.bitacora", "datamart.configuracion")
        File.Delete(Custody & "inf_proveedores-" & sDate & ".csv")
        File.WriteAllLines(FtpSupplier & "inf_proveedores-" & sDate & ".csv", lines)
        Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_FACTPROV', 'Ana', @p0, 1, 1)", "ana@company.example")
        Dim frm = NewWindow(server202:=True)
        If manual.HasValue Then
            frm.DTPReprocesaFP.Value = manual.Value
            frm.DTPReprocesaFP.Checked = True
        End If
        frm.MBtnResgProv.PerformClick()
        Return frm
    End Function

    <Fact>
    Public Sub ResgProvStoresTheNewRowsOfTheDaysFileAndLogsThem()
        Clear("landador.prov_fact_resg")
        ' This row matches the file's third line, so that line is not new. The row keeps its older
        ' fecha_archivo, and only two of the three lines are counted.
        Pg("insert into landador.prov_fact_resg values ('BBB020202BBB', 'F-2', 20, '0', '20261101')")
        Dim sDate As String = Format(Today, "yyyy-MM-dd")
        Using frm = RunResgProv(sDate, {"3,CCC030303CCC,F-3,7.25", "1,AAA010101AAA,F-1,1500.50", "2,BBB020202BBB,F-2,20"})
            Dim stored = Pg("select prov_rfc, prov_folio, prov_resg, prov_estado, fecha_archivo from landador.prov_fact_resg order by prov_rfc")
            ' Results are sorted by prov_rfc, not by file order. Amounts come back with two
            ' decimals (20 becomes 20.00), and fecha_archivo is sDate with the dashes removed.
            Assert.Equal({"AAA010101AAA|F-1|1500.50|0|" & sDate.Replace("-", ""), "BBB020202BBB|F-2|20.00|0|20261101", "CCC030303CCC|F-3|7.25|0|" & sDate.Replace("-", "")},
                         stored.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
            Dim log = Pg("select clave, columna, valor, valor_ant from datamart.bitacora")
            Assert.Equal("inf_proveedores-" & sDate & ".csv", log.Rows(0)("clave"))
            ' 3 lines minus 1 already stored gives "New rows: 2".
            Assert.Equal("New rows: 2", log.Rows(0)("valor"))
            Assert.Equal("Last Date: " & sDate, log.Rows(0)("valor_ant"))
            Assert.True(File.Exists(Custody & "inf_proveedores.csv"))
            Dim grid As DataTable = frm.MtrGrid3.DataSource
            Assert.Equal("archivo", grid.Columns(3).ColumnName)
            Assert.Equal("New rows: 2", grid.Rows(0)("procesados"))
            Assert.NotNull(MailWith("Subject: Proceso Facturas/Resguardo"))
        End Using
    End Sub

    <Fact>
    Public Sub ResgProvTakesTheManualDateAndLogsAnEmptyFile()
        Clear("landador.prov_fact_resg")
        ' An empty file on a manual date still writes one log row, marked MANUAL, with zero new
        ' rows.
        Using frm = RunResgProv("2026-01-05", {}, New Date(2026, 1, 5))
            Dim log = Pg("select columna, valor, valor_ant from datamart.bitacora")
            Assert.Equal({"MANUAL", "New rows: 0", "Last Date: 2026-01-05"}, log.Rows(0).ItemArray)
            Assert.Equal(0, Pg("select * from landador.prov_fact_resg").Rows.Count)

            ' An amount that can't be read stops the run with its error: the rows before it stay,
            ' and the run is not logged.
            File.WriteAllLines(FtpSupplier & "inf_proveedores-2026-01-06.csv", {"1,AAA010101AAA,F-1,10", "2,BBB020202BBB,F-2,N/A"})
            ' The picker is still checked from the previous run, so only its Value needs changing.
            frm.DTPReprocesaFP.Value = New Date(2026, 1, 6)
            ' The FormatException from the unreadable amount escapes PerformClick unhandled.
            Assert.Throws(Of FormatException)(Sub() frm.MBtnResgProv.PerformClick())
            ' The first line was stored before the second failed, and it is not rolled back.
            Assert.Equal(1, Pg("select * from landador.prov_fact_resg").Rows.Count)
            ' The only log row is still the one from the empty run.
            Assert.Equal(1, Pg("select * from datamart.bitacora").Rows.Count)
        End Using
    End Sub

End Class
