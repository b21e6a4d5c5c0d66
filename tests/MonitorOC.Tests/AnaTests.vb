Imports System.IO
Imports MiniExcelLibs

''' <summary>
''' Tests the ANA load end to end. A spreadsheet is written into a fresh folder, then the test
''' checks the rows in the three pedimentos tables, the file's move into Procesado, the summary grid
''' and the mail. It also covers a rerun and a non-numeric amount.
''' </summary>
Public Class AnaTests

    ''' <summary>
    ''' The first row gives the column names, all typed Object, and each later row becomes one data
    ''' row. At least one row is required, since rows(0) is read unconditionally, and each data row
    ''' must be no wider than the header.
    ''' </summary>
    Private Shared Function Sheet(ParamArray rows As Object()()) As DataTable
        Dim dt As New DataTable()
        For Each c In rows(0)
            dt.Columns.Add(CStr(c), GetType(Object))
        Next
        For Each r In rows.Skip(1)
            dt.Rows.Add(r)
        Next
        Return dt
    End Function

    ' A customs spreadsheet: two declaration headers, then three lines, one with a marbete range.
    Private Shared Sub WriteCustoms(sFile As String, Optional sAmount As Object = 16.5)
        ' The first declaration's IVA comes from sAmount, so a bad value can be put there. Its TC
        ' and TC_ORIG carry more decimals than are kept, so the rounding asserted later is
        ' visible.
        Dim hdr = Sheet({"PEDIMENTO", "CVE", "FECHA", "ADUANA", "TC", "TC_ORIG", "DTA", "IGI", "IVA", "IEPS265", "IEPS30", "IEPS53", "CUOTA"},
                        {"26 47 3XX 6000001", "A1", "03/12/2026", "470", 17.1234, 17.123456789, 10, 0, sAmount, 0, 0, 0, 0},
                        {"26 47 3XX 6000002", "A1", "04/12/2026", "470", 17.2, 17.2, 11, 0, 8, 0, 0, 0, 0})
        Dim det = Sheet({"PEDIMENTO", "PARTIDA", "DESCRIPCION", "IVA", "PCNT_IVA", "IGI", "PCNT_IGI", "IEPS", "PCNT_IEPS", "CUOTA", "MARBETES"},
                        {"26 47 3XX 6000001", 1, "VINO TINTO", 16.5, 16, 0, 0, 0, 0, 0, "Ii50638085/50638094 Ii50638100/50638109"},
                        {"26 47 3XX 6000001", 2, "QUESO", 3, 16, 0, 0, 0, 0, 0, "-"},
                        {"26 47 3XX 6000002", 1, "ACEITE", 8, 16, 0, 0, 0, 0, 0, "-"})
        ' The two sheets are named Encabezado and Detalle; overwriteFile lets the same path be
        ' written again.
        MiniExcel.SaveAs(sFile, New Dictionary(Of String, Object) From {{"Encabezado", hdr}, {"Detalle", det}}, overwriteFile:=True)
    End Sub

    ''' <summary>
    ''' Each call gets a unique temp folder whose Procesado subfolder already exists. It empties the
    ''' pedimentos and configuration tables, then adds the MONITOR_PEDIMENTOS EML row that the mail
    ''' assertion below depends on.
    ''' </summary>
    Public Shared Function NewFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "ana-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sDir, "Procesado"))
        Clear("datamart.pedimentos_hdr", "datamart.pedimentos_det", "datamart.pedimentos_marb", "datamart.configuracion")
        Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_PEDIMENTOS', 'Ana', @p0, 1, 2)", "ana@company.example")
        Return sDir
    End Function

    <Fact>
    Public Sub ArchivosAnaLoadsHeadersLinesAndRangesAndMovesTheFile()
        Dim sDir As String = NewFolder()
        WriteCustoms(Path.Combine(sDir, "dic.xlsx"))
        ClearMail()
        Using frm = NewWindow(server202:=True)
            frm.MTxtRepANA.Text = sDir
            Assert.Empty(Closing(Sub() frm.MBtnANA.PerformClick()))
            ' TC 17.1234 comes back with six decimals (17.123400), while TC_ORIG 17.123456789 is
            ' rounded to five (17.12346), and the dd/MM/yyyy FECHA text becomes a real date.
            Assert.Equal({"26 47 3XX 6000001|2026-12-03|17.123400|17.12346", "26 47 3XX 6000002|2026-12-04|17.200000|17.20000"},
                         Pg("select pedimento, to_char(fecha_entrada, 'YYYY-MM-DD'), tipo_cambio, tc_origen from datamart.pedimentos_hdr order by 1").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
            Assert.Equal(3, Pg("select * from datamart.pedimentos_det").Rows.Count)
            ' The "Ii" prefix lands in serie and each slash pair in rango_ini/rango_fin; ordering
            ' by the third column puts the two ranges in start order.
            Assert.Equal({"26 47 3XX 6000001|Ii|50638085|50638094", "26 47 3XX 6000001|Ii|50638100|50638109"},
                         Pg("select pedimento_g1, serie, rango_ini, rango_fin from datamart.pedimentos_marb order by 3").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
            Assert.True(File.Exists(Path.Combine(sDir, "Procesado", "dic.xlsx")))
            Assert.False(File.Exists(Path.Combine(sDir, "dic.xlsx")))
            Dim grid As DataTable = frm.MtrGrid3.DataSource
            ' The grid counts lines per declaration, two for the first and one for the second; the
            ' counts are Long, hence 2L and 1L.
            Assert.Equal({2L, 1L}, grid.Rows.Cast(Of DataRow).OrderBy(Function(r) r("pedimento")).Select(Function(r) CLng(r("partidas"))))
            Assert.NotNull(MailWith("Subject: Procesamiento de Archivos de Pedimentos ANA"))

            ' A second run of the same file adds nothing.
            File.Move(Path.Combine(sDir, "Procesado", "dic.xlsx"), Path.Combine(sDir, "dic.xlsx"))
            ' After moving the file back and clicking again, the counts must stay at 2, 3 and 2,
            ' so a declaration loaded twice must add no header, line or range rows.
            frm.MBtnANA.PerformClick()
            Assert.Equal(2, Pg("select * from datamart.pedimentos_hdr").Rows.Count)
            Assert.Equal(3, Pg("select * from datamart.pedimentos_det").Rows.Count)
            Assert.Equal(2, Pg("select * from datamart.pedimentos_marb").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ArchivosAnaStopsOnANonNumericAmountAndLoadsThePickedFilesFolder()
        Dim sDir As String = NewFolder()
        ' "N/A" goes into the first header's IVA, which must stop the load with the message
        ' asserted below.
        WriteCustoms(Path.Combine(sDir, "mal.xlsx"), "N/A")
        Using frm = NewWindow(server202:=True)
            ' As after a pick: the box holds the file, and its folder is loaded.
            frm.MTxtRepANA.Text = Path.Combine(sDir, "mal.xlsx")
            Dim shown = Closing(Sub() frm.MBtnANA.PerformClick())
            Assert.Equal({"Reportes ANA:: Valor numérico no válido: N/A"}, shown)
            ' On failure nothing is stored, and the file stays in place instead of moving to
            ' Procesado.
            Assert.Equal(0, Pg("select * from datamart.pedimentos_hdr").Rows.Count)
            Assert.True(File.Exists(Path.Combine(sDir, "mal.xlsx")))
        End Using
    End Sub

End Class
