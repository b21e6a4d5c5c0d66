Imports System.IO

''' <summary>
''' Checks the payment-advice load: new vouchers from each inbox INF are stored, lines that must be
''' skipped are left out, the files are archived and the grid sums each voucher.
''' </summary>
Public Class DesgloseTests

    Private Const Inbox As String = "/192.168.1.104/EdcConnect/JALVAVIA/REMADV/INF/"

    ''' <summary>
    ''' Builds an 18-field &amp;-line: field 1 is the voucher, 10 the document, 11 the amount, 12
    ''' the adjustment (0) and 13 the discount (0.50).
    ''' </summary>
    Private Shared Function Advice(voucher As String, doc As String, amount As String) As String
        Return String.Join("&", {voucher, "20261210", "TRF", "P123", "7501234567890", "MXN", "RAZON DOC", "PROVEEDOR SA", "FAC", doc, amount, "0", "0.50", "20261201", "7500000000001", "C1", "F" & doc, "OC" & doc})
    End Function

    <Fact>
    Public Sub DesglosePagosStoresTheNewVouchersArchivesTheFilesAndSumsThem()
        Clear("landador.wm_aviso_pago", "datamart.configuracion")
        ' CH-OLD already exists, so its D9 line in uno.INF is skipped and the old row stays the
        ' only one.
        Pg("insert into landador.wm_aviso_pago (num_comprob, importe, fechareg) values ('CH-OLD', 1, '2026-01-01 10:00')")
        Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_DESGLOSE', 'Ana', @p0, 1, 1)", "ana@company.example")
        If Directory.Exists(Inbox) Then Directory.Delete(Inbox, True)
        Directory.CreateDirectory(Inbox)
        ' Besides four new lines, uno.INF holds a blank line, a two-field line and a CH-OLD line,
        ' none of which may be stored. CH-10 beside CH-100 checks that vouchers sharing a prefix
        ' stay apart.
        File.WriteAllLines(Inbox & "uno.INF", {Advice("CH-100", "D1", "1500.25"), "", "corta&1", Advice("CH-100", "D2", "99.75"), Advice("CH-10", "D4", "1"), Advice("CH-OLD", "D9", "5")})
        File.WriteAllLines(Inbox & "dos.INF", {Advice("CH-200", "D3", "10")})
        ClearMail()
        Using frm = NewWindow()
            frm.OcPathCombo.SelectedIndex = 1
            Assert.Empty(Closing(Sub() frm.MBtnDesglPagos.PerformClick()))
            Dim stored = Pg("select num_comprob, num_docto, importe, ajuste, descuento, fechareg from landador.wm_aviso_pago where num_comprob <> 'CH-OLD' order by num_docto")
            ' Amounts come back with two decimals, so 1 is shown as 1.00, and the rows are ordered
            ' by document.
            Assert.Equal({"CH-100|D1|1500.25|0.00|0.50", "CH-100|D2|99.75|0.00|0.50", "CH-200|D3|10.00|0.00|0.50", "CH-10|D4|1.00|0.00|0.50"},
                         stored.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Take(5))))
            ' fechareg is text in yyyy-MM-dd HH:mm form, the same shape as the older row's value.
            Dim sStamp As String = stored.Rows(0)("fechareg")
            Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d$", sStamp)
            Assert.Equal(1, Pg("select * from landador.wm_aviso_pago where num_comprob = 'CH-OLD'").Rows.Count)
            Assert.Empty(Directory.GetFiles(Inbox))
            Dim bkp As String = Inbox & "Respaldo/" & Format(Now, "yyyyMM") & "/"
            ' Backups go to Respaldo/yyyyMM, named with today's yyyyMMdd, a variable part, and the
            ' INF's base name with .txt.
            Assert.Equal(2, Directory.GetFiles(bkp, Format(Now, "yyyyMMdd") & "_*_uno.txt").Length + Directory.GetFiles(bkp, Format(Now, "yyyyMMdd") & "_*_dos.txt").Length)
            Dim grid As DataTable = frm.MtrGrid3.DataSource
            ' CH-100 sums two documents, 1500.25 + 99.75 = 1,600, shown with a thousands
            ' separator.
            Assert.Equal({"CH-10|1|1", "CH-100|2|1,600", "CH-200|1|10"}, grid.Rows.Cast(Of DataRow).OrderBy(Function(r) r("num_comprob")).Select(Function(r) r("num_comprob") & "|" & r("num_docs") & "|" & r("importe")))
            Assert.Contains("<td>CH-100</td>", MailWith("Subject: Procesamiento de Archivos de Desglose de Pagos WM"))
        End Using
    End Sub

End Class
