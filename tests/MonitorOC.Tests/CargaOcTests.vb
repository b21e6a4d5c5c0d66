Imports System.IO

''' <summary>
''' Covers the purchase-order load. INF files are dropped into per-chain folders, then the test
''' checks the listing with amounts per classification, the stock shortage check, the archive of
''' processed files, and each chain's header layout through ProcessINFFiles.
''' </summary>
Public Class CargaOcTests

    ''' <summary>
    ''' This is the root of the chain folders, and each chain gets the subfolder "T" plus its code.
    ''' </summary>
    Private Const EdcConnect As String = "/192.168.1.104/EdcConnect/"

    ''' <summary>
    ''' Recreates the chain's folder empty and registers it as a DAT MONITOR_OC row: regla is the
    ''' code, descrip the name shown in the listing, and valor "\T" plus the code. The trailing
    ''' slash on the result lets callers append file names directly.
    ''' </summary>
    Private Shared Function Chain(code As String, name As String) As String
        Dim sDir As String = EdcConnect & "T" & code
        If Directory.Exists(sDir) Then Directory.Delete(sDir, True)
        Directory.CreateDirectory(sDir)
        Pg("insert into datamart.configuracion (tipo, nombre, regla, descrip, valor, req) values ('DAT', 'MONITOR_OC', @p0, @p1, @p2, 1)", code, name, "\T" & code)
        Return sDir & "/"
    End Function

    ''' <summary>
    ''' Empties every table these tests read or write, so rows left by another test cannot appear in
    ''' the lists.
    ''' </summary>
    Private Shared Sub ClearOrders()
        Clear("datamart.configuracion", "datamart.orders_txt", "datamart.orders_hdr", "datamart.articulos", "landador.iciloc", "landador.txt_walmart", "landador.txt_cityfresco",
              "landador.txt_heb", "landador.txt_liverpool", "landador.txt_palacioh", "landador.txt_orden_comp_wm")
    End Sub

    <Fact>
    Public Sub CargaOcLoadsTheNewOrdersListsThemWithAmountsAndArchivesTheFiles()
        ClearOrders()
        Dim sWal As String = Chain("WAL", "Walmart")
        Dim sCtf As String = Chain("CTF", "City Fresco")
        ' A-1 is classified ABA and A-2 VIN, and these classifications become the listing's amount
        ' columns.
        Pg("insert into datamart.articulos values ('A-1', '7501000000011', 'VINO', 'ABA'), ('A-2', '7501000000028', 'QUESO', 'VIN')")
        ' Only 30 pieces of A-1 are on hand, fewer than the 60 ordered below, which yields the
        ' single shortage row.
        Pg("insert into landador.iciloc values ('A-1', '01', 30, 0)")
        ' Order 4500000002 was already loaded on an earlier day, so its line in a.INF must not be
        ' loaded again, though the monitor grid still lists it.
        Pg("insert into landador.txt_walmart (num_ped, fecha_oc, fecha_canc, upc, cant_oc, empaque, precio, fecha_reg) values ('4500000002', '2026-12-01', '2026-12-20', '1', 1, 1, 1, @p0)", Today.AddDays(-1))
        Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_OC', 'Ana', @p0, 1, 1), ('EML', 'MONITOR_INV_NODISP', 'Ana', @p0, 1, 1)", "ana@company.example")
        ' Headers read order&date&start&cancel (yyMMdd here, yyyyMMdd in b.INF), and lines read
        ' order&UPC&packs&pack size&price. For 4500000001, 5×12 = 60 pieces at 10.50 give 630 ABA,
        ' and 2×6 = 12 at 100 give 1,200 VIN.
        File.WriteAllLines(sWal & "a.INF", {"4500000001&261210&261201&261220&", "4500000001&7501000000011&5&12&10.50", "4500000001&7501000000028&2&6&100",
                                             "4500000002&261209&261201&261220&", "4500000002&7501000000011&1&1&1"})
        ' The UPC ending 999 matches no article, so this order lists NA items and no amounts.
        File.WriteAllLines(sWal & "b.INF", {"4500000003&20261211&20261201&20261221&", "4500000003&0000000000999&1&1&5"})
        ' directorio.txt is not an INF file; its last write time is what the WAL summary row shows
        ' as FECHA_OC.
        File.WriteAllText(sWal & "directorio.txt", "")
        ' The CTF order number has eleven digits, and 1 pack of 12 at 2 gives 24 ABA.
        File.WriteAllLines(sCtf & "c.INF", {"45000000004&261212&261201&261222&", "45000000004&7501000000011&1&12&2"})
        ClearMail()
        Using frm = NewWindow()
            frm.OcPathCombo.SelectedIndex = 1
            Dim grids As New List(Of DataTable)
            ' One click replaces the grid's source several times, so every table is captured to
            ' check the listing and the shortage table after they were replaced.
            AddHandler frm.MtrGrid3.DataSourceChanged, Sub() grids.Add(frm.MtrGrid3.DataSource)
            Assert.Empty(Closing(Sub() frm.MBtnOC.PerformClick()))

            ' The listing is sorted by chain code, with each summary row ("name - (n INF)") ahead
            ' of that chain's files.
            Dim listed = grids.Single(Function(g) g.Columns.Contains("ARCHIVO_INF"))
            Assert.Equal({"CTF|City Fresco - (1 INF)||||", "CTF|c.INF|45000000004|1|24|", "WAL|Walmart - (2 INF)||||",
                          "WAL|a.INF|4500000001|2|630|1,200", "WAL|b.INF|4500000003|NA||"},
                         listed.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", {"CLAVE", "ARCHIVO_INF", "NUM_OC", "ITEMS", "ABA", "VIN"}.Select(Function(c) r(c).ToString()))))
            Assert.Equal({"10/12/2026", "20/12/2026"}, {listed.Rows(3)("FECHA_OC"), listed.Rows(3)("FECHA_VENC")})
            ' Row 2 is the WAL summary row, and its FECHA_OC is the directorio.txt timestamp cut
            ' to 19 characters.
            Assert.Equal(File.GetLastWriteTime(sWal & "directorio.txt").ToString().Substring(0, 19), listed.Rows(2)("FECHA_OC"))

            Dim shortages = grids.Single(Function(g) g.Columns.Contains("piezas_disp"))
            Assert.Equal({"WAL|7501000000011|60|30"}, shortages.Rows.Cast(Of DataRow).Select(Function(r) r("origen") & "|" & r("upc") & "|" & r("piezas_ord") & "|" & CInt(r("piezas_disp"))))
            Assert.NotNull(MailWith("Subject: Inventario NO Disponible"))

            ' Only orders stored today are counted, so 4500000002 is absent; the ordinal sort puts
            ' the eleven-digit CTF order first.
            Assert.Equal({"45000000004", "4500000001", "4500000003"}, Pg("select distinct num_oc from datamart.orders_txt where fecha_reg >= current_date").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).OrderBy(Function(s) s, StringComparer.Ordinal))
            Assert.Equal(1, Pg("select * from landador.txt_walmart where num_ped = '4500000002'").Rows.Count)
            Dim monitor As DataTable = frm.MtrGrid3.DataSource
            ' The last grid is the monitor, which lists all four orders, including the one loaded
            ' on an earlier day.
            Assert.Equal({"45000000004", "4500000001", "4500000002", "4500000003"}, monitor.Rows.Cast(Of DataRow).Select(Function(r) r("num_oc").ToString()))
            Assert.NotNull(MailWith("Subject: Monitoreo de Ordenes de Compra"))
            Assert.Equal("Ult. Ejec. = " & Format(Now, "HH:mm"), frm.MLblLast.Text)

            Assert.Empty(Directory.GetFiles(sWal, "*.INF"))
            Dim bkp As String = sWal & "Respaldo/" & Format(Now, "yyyyMM")
            ' Every INF leaves the chain folder, and copies land in Respaldo/yyyyMM as .txt behind
            ' a 14-character prefix that this comparison cuts off.
            Assert.Equal({"a.txt", "b.txt"}, Directory.GetFiles(bkp).Select(Function(f) Path.GetFileName(f).Substring(14)).OrderBy(Function(f) f))
        End Using
    End Sub

    ' Runs the chain's INF lines through ProcessINFFiles; returns the listed orders as "order|dd/MM/yyyy".
    Private Shared Function Process(frm As Global.MonitorOC.MonitorOC, code As String, ParamArray lines As String()) As String()
        ' Each call uses a fresh temp folder holding only x.INF, so just these lines are
        ' processed. Column 1 of dtArchivos is read as the order and column 2 as its date.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "inf-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        File.WriteAllLines(Path.Combine(sDir, "x.INF"), lines)
        frm.ProcessINFFiles(code, sDir, New DirectoryInfo(sDir).GetFiles("*.INF"))
        Dim dtArchivos As DataTable = Field(frm, "dtArchivos")
        Return dtArchivos.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(1)) & "|" & CDate(r(2)).ToString("dd/MM/yyyy")).ToArray()
    End Function

    ''' <summary>
    ''' Returns the landing table as sorted order|upc|yyyyMMdd strings, showing what was loaded
    ''' whatever the listing left out.
    ''' </summary>
    Private Shared Function Loaded(table As String) As String()
        Return Pg("select num_ped || '|' || upc || '|' || to_char(fecha_oc, 'YYYYMMDD') from landador." & table & " order by 1").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub EachChainFindsItsOrderHeadersAsItsLayoutSays()
        ClearOrders()
        Using frm = NewWindow()
            frm.InitForm()
            ' Walmart: the order number fills the first ten characters; a shorter one is no header,
            ' and its lines are not loaded.
            Assert.Equal({"4500000011|10/12/2026"}, Process(frm, "WAL", "450000099&261210&261201&261220&", "450000099&7501000000011&1&1&1",
                                                          "4500000011&261210&261201&261220&", "4500000011&7501000000011&1&1&1"))
            ' Only the ten-digit order's line reaches the table; the nine-digit header and its
            ' line are both dropped.
            Assert.Equal({"4500000011|7501000000011|20261210"}, Loaded("txt_walmart"))
            ' HEB: the first line gives the header's length, and the order takes a leading zero.
            Assert.Equal({"0777|11/12/2026"}, Process(frm, "HEB", "777&20261211&20261201&20261221&", "777&7501000000028&2&6&3"))
            ' The leading zero is stored as well (0777), and the eight-digit yyyyMMdd date is read
            ' as given.
            Assert.Equal({"0777|7501000000028|20261211"}, Loaded("txt_heb"))
            ' Palacio de Hierro: the first line too, with commas.
            Assert.Equal({"PH12345|12/12/2026"}, Process(frm, "PHIE", "PH12345,261212,261201,261222,", "PH12345,7501000000011,1,1,1"))
            Assert.Equal({"PH12345|7501000000011|20261212"}, Loaded("txt_palacioh"))
            ' Liverpool: five characters before the order date.
            Assert.Equal({"12345678|13/12/2026"}, Process(frm, "LIV", "12345678&AB01C261213&261201&261223&", "12345678&7501000000011&1&1&1"))
            Assert.Equal({"12345678|7501000000011|20261213"}, Loaded("txt_liverpool"))
            ' City Fresco: orders marked &CS&, &EA& or &GRM& are left out of the list, but loaded.
            Assert.Equal({"45000000022|14/12/2026"}, Process(frm, "CTF", "45000000021&261214&261201&261224&CS&", "45000000021&7501000000011&1&1&1",
                                                           "45000000022&261214&261201&261224&", "45000000022&7501000000028&1&1&1"))
            ' The order marked CS is in the table even though the listing left it out.
            Assert.Equal({"45000000021|7501000000011|20261214", "45000000022|7501000000028|20261214"}, Loaded("txt_cityfresco"))
            ' Comercial Mexicana: City Fresco's layout and tables.
            Assert.Equal({"45000000031|15/12/2026"}, Process(frm, "COM", "45000000031&261215&261201&261225&", "45000000031&7501000000011&1&1&1"))
            ' Contains is used because the earlier CTF rows are still there; ClearOrders ran only
            ' once, at the start.
            Assert.Contains("45000000031|7501000000011|20261215", Loaded("txt_cityfresco"))
        End Using
    End Sub

End Class
