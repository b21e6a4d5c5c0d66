Imports System.IO

''' <summary>
''' Covers two upload jobs, the custody report CSV and the day's paid-invoice export, plus the
''' form's CSV writer on its own.
''' </summary>
Public Class FtpJobTests

    ''' <summary>
    ''' The uploaded files are read back from beneath this folder.
    ''' </summary>
    Private Const FtpCompany As String = "/tmp/monitoroc-ftp/ftpuser@ftp.example"

    <Fact>
    Public Sub UploadFtpWritesTheCustodyReportCopiesUploadsAndLogsIt()
        ClearMail()
        Clear("landador.prov_fact_resg", "datamart.bitacora", "datamart.configuracion")
        ' The two custody amounts, 1500.5 and 20, must be written with two decimals, as 1500.50
        ' and 20.00.
        Pg("insert into landador.prov_fact_resg values ('AAA010101AAA', 'F-1', 1500.5, '0', '20261201'), ('BBB020202BBB', 'F-2', 20, '1', '20261202')")
        Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_RESGUARDOS_PROV', 'Ana', @p0, 1, 1)", "ana@company.example")
        ' The dated copy is written under the startup folder's InfResguardos, so that folder must
        ' exist first.
        Dim sLocal As String = Application.StartupPath & "/InfResguardos"
        Directory.CreateDirectory(sLocal)
        Dim sShare As String = "/192.168.1.104/F/Beldavan 2020/InfResguardos/inf_resguardos.CSV"
        ' Earlier outputs are deleted so the reads below can only see files from this run.
        File.Delete(sShare)
        File.Delete(FtpCompany & "/resguardos/Resguardos/inf_resguardos.CSV")
        Using frm = NewWindow(server202:=True)
            frm.MBtnInfResgFTP.PerformClick()
            Dim expected = {"rfc,folio,resguardo,estado,fecha", "AAA010101AAA,F-1,1500.50,0,20261201", "BBB020202BBB,F-2,20.00,1,20261202"}
            Assert.Equal(2, frm.MtrGrid3.Rows.Count)
            Assert.Equal(expected, File.ReadAllLines(sShare))
            Assert.Equal(expected, File.ReadAllLines(FtpCompany & "/resguardos/Resguardos/inf_resguardos.CSV"))
            ' The local copy carries today's yyyyMMdd plus a variable suffix, and the last one
            ' found must also be on the share.
            Dim dated = Directory.GetFiles(sLocal, "inf_resguardos_" & Format(Now, "yyyyMMdd") & "_*.CSV")
            Assert.NotEmpty(dated)
            Assert.True(File.Exists("/192.168.1.104/F/Beldavan 2020/InfResguardos/" & Path.GetFileName(dated.Last())))
            Dim log = Pg("select tipo, clave, descrip from datamart.bitacora")
            Assert.Equal("RESGP", log.Rows(0)("tipo"))
            ' The log names the file in lower case and gives its size in KB, which is 0 for this
            ' three-line file.
            Assert.Equal("Upload inf_resguardos.csv (0 KB)", log.Rows(0)("descrip"))
            Assert.NotNull(MailWith("Subject: Proceso InfResguardos - " & Format(Now, "dd/MM/yyyy")))
        End Using
    End Sub

    ''' <summary>
    ''' Writes one paid invoice across four tables, linked by batch 7 and entry = amount. audtdate
    ''' doubles as the paid date, and the export shows "Proveedor, V1" as "Proveedor V1" and uuid-v1
    ''' as UUID-V1.
    ''' </summary>
    Private Sub PaidInvoice(db As String, vend As String, audtdate As Integer, amount As Decimal)
        Pg("insert into " & db & ".apobl (idvend, idinvc, dateinvc, datepaid, cntbtch, cntitem, amtinvctc, idtrxtype, swpaid, amtduetc, audtdate, idbank) " &
           "values (@p0, @p1, 20261101, @p2, 7, @p3, @p4, 12, 1, 0, @p2, 'BAN01')", vend, "FAC-" & vend, audtdate, CInt(amount), amount)
        Pg("insert into " & db & ".apibh values (7, @p0, @p1)", CInt(amount), "Proveedor, " & vend)
        Pg("insert into " & db & ".apibho values (7, @p0, 'UUIDCFDI', @p1)", CInt(amount), "uuid-" & vend.ToLower())
        Pg("insert into " & db & ".apven values (@p0, @p1)", vend, "RFC" & vend)
    End Sub

    <Fact>
    Public Sub FactProvPagWritesTheDaysPaidInvoicesAndUploadsThem()
        ClearMail()
        Clear("landador.apobl", "landador.apibh", "landador.apibho", "landador.apven", "datamart.configuracion")
        ' Only V1 is paid today, so the default run exports just its line, and V2 can only be
        ' reached through the manual date.
        Dim iToday As Integer = CInt(Format(Today, "yyyyMMdd"))
        PaidInvoice("landador", "V1", iToday, 100)
        PaidInvoice("landador", "V2", 20200102, 200)
        Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_FACTPROV_PAG', 'Ana', @p0, 1, 1)", "ana@company.example")
        Using frm = NewWindow(server202:=True)
            frm.MBtnFactProvPag.PerformClick()
            Dim sName As String = "FacturasProvPag_" & iToday & ".csv"
            Dim lines = File.ReadAllLines(FtpCompany & "/FacProvPagadas/" & sName)
            Assert.Equal({"IDVEND,NAMEVEND,TAXCODE,IDINVC,DATEINVC,DATEPAID,CNTBTCH,CNTITEM,AMTINVCTC,UUID",
                          "V1,Proveedor V1,RFCV1,FAC-V1,20261101," & iToday & ",7,100,100.00,UUID-V1"}, lines)
            Assert.Equal(lines, File.ReadAllLines("/192.168.1.104/F/Beldavan 2020/FacturasProv_Pagadas/" & sName))
            Assert.NotNull(MailWith("Subject: =?utf-8?Q?Env=C3=ADo=20FacturasProv=5FPagadas"))
            Assert.Equal("Ult. Ejec. = " & Format(Now, "HH:mm"), frm.MLblLast.Text)

            ' The Manual date exports that day instead.
            frm.DTPReprocesaFPPag.Value = New Date(2020, 1, 2)
            frm.DTPReprocesaFPPag.Checked = True
            frm.MBtnFactProvPag.PerformClick()
            Assert.Equal("V2,Proveedor V2,RFCV2,FAC-V2,20261101,20200102,7,200,200.00,UUID-V2", File.ReadAllLines(FtpCompany & "/FacProvPagadas/FacturasProvPag_20200102.csv")(1))
        End Using
    End Sub

    <Fact>
    Public Sub TheCsvWriterPutsAHeaderThenOneUnquotedLineARow()
        ' GetTempFileName creates an empty file, which the writer then overwrites.
        Dim sFile As String = Path.GetTempFileName()
        Dim dt As New DataTable()
        dt.Columns.Add("A") : dt.Columns.Add("B", GetType(Decimal))
        Using frm = NewWindow()
            ' An empty table still produces the header line, and the call returns True.
            Assert.True(frm.WriteDatatableToCSVFile(sFile, dt))
            Assert.Equal({"A,B"}, File.ReadAllLines(sFile))
            dt.Rows.Add("x y", 1.5D)
            dt.Rows.Add("""q""", 2D)
            dt.Rows.Add(DBNull.Value, 3D)
            frm.WriteDatatableToCSVFile(sFile, dt)
            ' Values are written as-is: no quoting for spaces or quotes, DBNull as an empty field,
            ' decimals as 1.5, 2 and 3. The second write replaces the file, so the header appears
            ' only once.
            Assert.Equal({"A,B", "x y,1.5", """q"",2", ",3"}, File.ReadAllLines(sFile))
        End Using
    End Sub

End Class
