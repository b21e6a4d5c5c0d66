' Scans each store's folder for order files, loads their lines into staging tables and a summary
' table, and shows order, shortage and supplier results in one shared grid, MtrGrid3.
' RefreshOrderGrid drives the main flow: it counts INF files for each row of dtTiendas, calls
' ProcessINFFiles for each folder that has any, then queries the database for each order that call
' put into dtArchivos. ProcessINFFiles has to run before those queries, because it fills
' dtArchivos and moves each file it reads to a backup folder, so a later scan no longer sees that
' file. Carga_ResguardosProv is a separate path that downloads a daily CSV, reads it through a
' text OLE DB connection and logs the load. All three report progress through MtrProgBar and
' OnLoading and can start an email through SMTPEmailSend.
Imports System.IO
Imports MetroFramework
Imports MetroFramework.Controls
Imports System.Data
Imports System.Data.OleDb

Partial Public Class MonitorOC
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Rebuilds MtrGrid3 from the store folders under the path selected in OcPathCombo. It updates
    ''' dtTiendas with file counts and timestamps, processes new INF files, and ends by showing
    ''' order status rows. strTime is not read here, and exceptions are rethrown unchanged.
    ''' </summary>
    Private Sub RefreshOrderGrid(strTime As String)
        Try
            OnLoading(True)

            InitForm()

            Dim strSQLCmd As String

            Dim strFilesPath As String
            Dim intINFFiles As Integer
            Dim intINFTotal As Integer = 0
            Dim strLastInProcess As String = ""
            Dim dtTxtFiles As DataTable
            Dim drTiendas As DataRow
            Dim drFilesInfo As DataRow
            Dim drMtrGrid3 As DataRow
            Dim strCve As String
            Dim strTienda As String
            Dim strLookPath As String
            Dim strTxtFile As String
            Dim intOCItems As Integer
            Dim intOCABA As Integer
            Dim intOCVin As Integer

            ' Get last run execution files date
            For Each drTiendas In dtTiendas.Rows
                ' Each store folder is the selected base path and the row's RUTA text joined
                ' directly, so one of the two values must carry the path separator. GetFiles
                ' throws if the folder does not exist, which stops the whole refresh.
                strFilesPath = OcPathCombo.SelectedItem.Value.ToString + drTiendas.Item("RUTA").ToString
                Dim diFiles As New System.IO.DirectoryInfo(strFilesPath)
                Dim aryFiles As System.IO.FileInfo() = diFiles.GetFiles
                ' These are reset for each store. intINFTotal instead adds up across all stores,
                ' and later decides whether the shortage query and the '***' filter run.
                intINFFiles = 0
                strLastInProcess = ""
                For Each fsFiles As System.IO.FileInfo In aryFiles
                    OnLoading(True)
                    ' The extension is upper-cased before the match, so .inf and .INF both count.
                    Select Case UCase(fsFiles.Extension)
                        Case ".TXT"
                            If LCase(fsFiles.Name) = "directorio.txt" Then
                                ' Keeps the first 19 characters of the culture-formatted
                                ' LastWriteTime of directorio.txt. If the folder has no such file,
                                ' the column gets an empty string.
                                strLastInProcess = Microsoft.VisualBasic.Left(fsFiles.LastWriteTime.ToString, 19)
                            End If
                        Case ".INF"
                            intINFFiles += 1
                            intINFTotal += 1
                        Case Else
                            ' Do nothing
                    End Select
                Next
                drTiendas.Item("ULT_EJECUCION") = strLastInProcess
                drTiendas.Item("INF") = intINFFiles
            Next ' drTiendas
            OnLoading(False)

            OnLoading(True)
            ' dtOCInfo is the table already bound to MtrGrid3, so rows added to it show up in the
            ' grid directly.
            Dim dtOCInfo As DataTable = MtrGrid3.DataSource
            dtOCInfo.Rows.Clear()
            Dim intRowsCount As Integer = 1
            Dim intRowsTotal As Integer = dtTiendas.Rows.Count()
            Dim strINFFilesCount As String

            For Each drTiendas In dtTiendas.Rows
                drMtrGrid3 = dtOCInfo.NewRow
                strCve = drTiendas(0).ToString
                strTienda = drTiendas(1).ToString
                ' Reads the row by column position. The header text uses this count, while the
                ' folder is listed again just below to get the actual files to process.
                intINFFiles = drTiendas(3)
                strLookPath = OcPathCombo.SelectedItem.Value.ToString + drTiendas.Item("RUTA").ToString
                Dim di3 As New System.IO.DirectoryInfo(strLookPath)
                Dim aryFiles3 As System.IO.FileInfo() = di3.GetFiles("*.INF")
                ' For example, 2 files give " - (2 INF)", which is appended to the store name. A
                ' count of 0 appends nothing.
                strINFFilesCount = IIf(intINFFiles = 0, String.Empty, " - (" + CStr(intINFFiles) + " INF)")
                drMtrGrid3.Item("CLAVE") = strCve
                drMtrGrid3.Item("TIENDA") = strTienda
                drMtrGrid3.Item("ARCHIVO_INF") = strTienda + strINFFilesCount
                drMtrGrid3.Item("NUM_OC") = String.Empty
                drMtrGrid3.Item("FECHA_OC") = drTiendas(2).ToString
                drMtrGrid3.Item("FECHA_VENC") = String.Empty
                dtOCInfo.Rows.Add(drMtrGrid3)

                ' A header row is added for every store. Detail rows follow only when the folder
                ' holds INF files.
                If aryFiles3.Length > 0 Then
                    ' ProcessINFFiles clears and refills dtArchivos, so the inner loop sees only
                    ' orders from this store's files whose numbers were new.
                    ProcessINFFiles(strCve, strLookPath, aryFiles3)
                    For Each drFilesInfo In dtArchivos.Rows
                        strTxtFile = drFilesInfo(1).ToString
                        ' Counts the order's matched lines and splits the rounded price totals
                        ' into section ABA and all other sections. Single quotes in the values are
                        ' doubled. Lines with no articulos row for the same 14-digit zero-padded
                        ' UPC are not counted.
                        strSQLCmd = "select count(*) as items, " +
                                    "       convert(int, isnull(round(sum(case when seccion = 'ABA' then precio_oc else 0 end), 0), 0)) as importe_aba, " +
                                    "       convert(int, isnull(round(sum(case when seccion = 'ABA' then 0 else precio_oc end), 0), 0)) as importe_vin " +
                                    "  from DATAMART..ORDERS_TXT t " +
                                    " inner join DATAMART..articulos a ON dbo.fnZeroLeft(a.upc, 14) = dbo.fnZeroLeft(t.upc, 14) " +
                                    " where t.origen = '" + Replace(strCve, "'", "''") + "' and num_oc = '" + Replace(strTxtFile, "'", "''") + "'"
                        dtTxtFiles = DataTableSQL(strSQLCmd, Nothing)

                        ' Get Global Summary Info and Fill Grid # 1
                        intOCItems = CInt(dtTxtFiles.Rows(0).Item("items"))
                        ' With no matched lines the sums are not read, and the row shows "NA"
                        ' items and blank amounts.
                        If intOCItems = 0 Then
                            intOCABA = 0
                            intOCVin = 0
                        Else
                            intOCABA = CInt(dtTxtFiles.Rows(0).Item("importe_aba"))
                            intOCVin = CInt(dtTxtFiles.Rows(0).Item("importe_vin"))
                        End If

                        drMtrGrid3 = dtOCInfo.NewRow
                        drMtrGrid3.Item("CLAVE") = strCve
                        drMtrGrid3.Item("TIENDA") = strTienda
                        drMtrGrid3.Item("ARCHIVO_INF") = drFilesInfo(0).ToString
                        drMtrGrid3.Item("NUM_OC") = strTxtFile
                        drMtrGrid3.Item("ITEMS") = If(intOCItems = 0, "NA", CStr(intOCItems))
                        ' Amounts are whole numbers with thousands separators, so 1234567 becomes
                        ' 1,234,567. A zero amount is shown blank.
                        drMtrGrid3.Item("ABA") = If(intOCABA = 0, "", Format(intOCABA, "#,##0"))
                        drMtrGrid3.Item("VIN") = If(intOCVin = 0, "", Format(intOCVin, "#,##0"))
                        drMtrGrid3.Item("FECHA_OC") = Format(drFilesInfo(2), "dd/MM/yyyy")
                        drMtrGrid3.Item("FECHA_VENC") = Format(drFilesInfo(3), "dd/MM/yyyy")
                        dtOCInfo.Rows.Add(drMtrGrid3)
                    Next ' dtArchivos
                End If

                ' Sets the bar to the integer percent of stores done; for example, store 3 of 12
                ' gives 25. intRowsTotal is at least 1 here, because the loop runs only when
                ' dtTiendas has rows.
                MtrProgBar.Value = (intRowsCount / intRowsTotal) * 100
                intRowsCount += 1
            Next ' dtTiendas

            Dim strWhere As String
            ' If no INF file was found in any store, the final query shows all rows of the latest
            ' date. Otherwise the shortage check runs first, and the final query keeps only rows
            ' whose ord_venta starts with '***'.
            If intINFTotal = 0 Then
                strWhere = ""
            Else
                strWhere = " and substring(ord_venta, 1, 3) = '***' "

                ' Sums the last three days of status-0 order lines for each origin and UPC and
                ' turns cases into pieces (cant_oc times empaque). It keeps only lines where
                ' available stock DISP is less than the pieces ordered. Articles join here on a
                ' 13-digit zero-padded UPC, not 14 as in the per-order query.
                Dim strSQLCmdNA As String = "select q.origen, a.seccion as secc, q.upc, a.descrip, q.cjas_oc, q.empaque as empq, q.piezas_ord, v.DISP as piezas_disp " +
                                            "  from (" +
                                            "        select t.origen, t.upc, sum(t.cant_oc) as cjas_oc, max(t.empaque) as empaque, " +
                                            "               cast(sum(t.cant_oc * t.empaque) as int) as piezas_ord " +
                                            "          from " + tgtDatabase + "..vw_OCTIENDASTXT t " +
                                            "         where t.fecha_reg >= dateadd(dd, -3, getdate()) and t.estatus = '0' " +
                                            "         group by t.origen, t.upc " +
                                            "         ) q " +
                                            " inner join DATAMART..articulos a ON dbo.fnZeroLeft(a.upc,13) = dbo.fnZeroLeft(q.upc,13) " +
                                            " inner join " + tgtDatabase + "..vw_ICILOC v ON v.CVE_ART = a.cve_art " +
                                            " where v.DISP < q.piezas_ord " +
                                            " order by q.origen desc, a.seccion, a.descrip"
                TabularMetroGrid(MtrGrid3, strSQLCmdNA, MetroFramework.Drawing.MetroPaint.GetStyleColor(Style), Nothing, Nothing, Nothing)
                MtrGrid3.AutoResizeColumns()
                If MtrGrid3.Rows.Count > 0 Then
                    ' The email is sent only when the shortage query returned rows. The task is
                    ' not awaited, so the refresh goes on at once.
                    Dim tskNoDisp As Task(Of Boolean) = SMTPEmailSend("INV_NODISP", intINFTotal, Nothing, Nothing)
                End If

            End If

            Dim strExecTime As String = ""
            strSQLCmd = "select count(*) from " + tgtDatabase + "..[vw_OCTIENDASTXT_STATUS] " +
                        "where fecha_reg < cast(getdate() as date) and estatus = '0'"
            ' Counts status-0 entries registered before today. Any such leftover widens the final
            ' query to start from the oldest pending date.
            intOCItems = CInt(GetDataSQL(strSQLCmd, Nothing))
            If intOCItems > 0 Then
                ' Style 112 gives yyyyMMdd text, which the union below compares with fecha_reg.
                strSQLCmd = "select convert(char(8), min(fecha_reg), 112) from " + tgtDatabase + "..[vw_OCTIENDASTXT_STATUS] where estatus = '0'"
                strExecTime = GetDataSQL(strSQLCmd, Nothing)

                ' Ends with UNION so the latest-date query built next is appended. UNION also
                ' drops duplicate rows that appear in both parts.
                strSQLCmd = "select [proc], fecha_carga, origen, num_oc, fecha_oc, destino, ord_venta, monto, estatus " +
                            "  from vw_MONITORTXT " +
                            " where fecha_reg >= '" + strExecTime + "' and [proc] = 0 " +
                            " UNION "
            Else
                strSQLCmd = ""
            End If
            ' The latest registration date also comes from the status view as yyyyMMdd. strWhere
            ' applies only to this second part. Ordering by columns 1, 3, 6, 4 sorts by proc,
            ' origen, destino, num_oc.
            strSQLCmd = strSQLCmd + "select [proc], fecha_carga, origen, num_oc, fecha_oc, destino, ord_venta, monto, estatus " +
                                    "  from vw_MONITORTXT " +
                                    " where fecha_reg = (select convert(char(8), max(fecha_reg), 112) from " + tgtDatabase + "..[vw_OCTIENDASTXT_STATUS]) " + strWhere +
                                    " order by 1, 3, 6, 4 "
            ' This query gives the content MtrGrid3 shows when the method ends. Before this, the
            ' grid held the per-store rows and possibly the shortage list.
            TabularMetroGrid(MtrGrid3, strSQLCmd, MetroFramework.Drawing.MetroPaint.GetStyleColor(Style), Nothing, Nothing, Nothing)
            MtrGrid3.AutoResizeColumns()
            MtrProgBar.Value = 0

            OnLoading(False)
            If MtrGrid3.Rows.Count > 0 Then
                ' The "OC" email is started with the INF total whenever the grid has rows.
                Dim tskOC As Task(Of Boolean) = SMTPEmailSend("OC", intINFTotal, Nothing, Nothing)
            End If

            MLblLast.Text = "Ult. Ejec. = " + Format(Now(), "HH:mm")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads every INF file in one store folder. Each line longer than 12 characters is parsed, new
    ''' orders are summarized into dtArchivos, and their lines are inserted into the store's staging
    ''' table. Each file is then moved to a backup folder. asCode selects delimiter positions and
    ''' table names; an unknown code uses position 1 and "NA" tables.
    ''' </summary>
    Public Sub ProcessINFFiles(asCode As String, asFilesPath As String, arrFiles As FileInfo())
        Dim bdWriteFile As Boolean
        Dim sSQLCmd, sLine, sField, sData, sTabla, sTablaINS, sSpInsTxt, sSpInsOV, strFileBkpDir, sName As String
        Dim lInit1, lEnd1, lLoop, lFiles, lIdxOC, lOVTotal, lTxtFoundLn, lNextDel As Integer
        Dim oReader As System.IO.StreamReader = Nothing
        Dim oFile As FileStream
        Dim sFileName As String
        Dim sNumOC As String
        Dim drCurrFile As DataRow
        ' By default lines are split on "&", and any inserted line containing "." skips the
        ' progress update.
        Dim strSkipString As String = "."
        Dim strDelimiter As String = "&"
        Dim blNumOC As Boolean = False

        Try
            ' lIdxOC is the 1-based position where the first delimiter must fall for a line to
            ' start an order. For example, 11 means a 10-character order number followed by the
            ' delimiter.
            Select Case asCode
                Case "CHD", "WAL"  ' Chedraui / Walmart
                    lIdxOC = 11
                Case "CTF", "COM"  ' City Fresco / Comercial Mexicana
                    lIdxOC = 12
                Case "HEB"  ' HEB
                    ' For the two codes that set blNumOC, the position is not fixed in advance.
                    ' The first line's delimiter position becomes lIdxOC and stays there once
                    ' blNumOC is cleared.
                    strSkipString = "023850 001"
                    strDelimiter = "&"
                    lIdxOC = 0
                    blNumOC = True
                Case "LIV"  ' Liverpool
                    lIdxOC = 9
                Case "SOR"  ' Soriana
                    lIdxOC = 10
                Case "PHIE"  ' Palacio de Hierro
                    strSkipString = "113850 001"
                    strDelimiter = ","
                    lIdxOC = 0
                    blNumOC = True
                Case Else
                    lIdxOC = 1
            End Select

            ' Only one code skips 5 extra characters after the order number before reaching the
            ' date field.
            lNextDel = IIf(asCode = "LIV", 5, 0)

            ' sTabla is the staging table for raw lines. sTablaINS is checked for order numbers
            ' already loaded. sSpInsTxt runs after a file has added orders.
            Select Case asCode
                Case "CHD"
                    sTabla = "txt_orden_comp_ched"
                    sTablaINS = "txt_chedraui"
                    sSpInsTxt = "exec TXT_CHEDRAUI1"
                    sSpInsOV = "exec SP_INSERT_OV_CHEDRAUI 0 "
                Case "WAL"
                    sTabla = "txt_orden_comp_wm"
                    sTablaINS = "txt_walmart"
                    sSpInsTxt = "exec TXT_WALMART1"
                    sSpInsOV = "exec SP_INSERT_OV_WALMART 0 "
                Case "CTF", "COM"
                    sTabla = "txt_orden_comp_cf"
                    sTablaINS = "txt_cityfresco"
                    sSpInsTxt = "exec TXT_CITYFRESCO1"
                    sSpInsOV = "exec SP_INSERT_OV_CF 0 "
                Case "HEB"
                    sTabla = "txt_orden_comp_heb"
                    sTablaINS = "txt_heb"
                    sSpInsTxt = "exec TXT_INS_HEB"
                    sSpInsOV = "exec SP_INSERT_OV_HEB 0 "
                Case "LIV"
                    sTabla = "txt_orden_comp_liv"
                    sTablaINS = "txt_liverpool"
                    sSpInsTxt = "exec TXT_LIVERPOOL1"
                    sSpInsOV = "exec SP_INSERT_OV_LIVERPOOL 0 "
                Case "SOR"
                    sTabla = "txt_orden_comp_sor"
                    sTablaINS = "txt_soriana"
                    sSpInsTxt = "exec TXT_SORIANA1"
                    sSpInsOV = "exec SP_INSERT_OV_SORIANA 0 "
                Case "PHIE"
                    sTabla = "txt_orden_comp_ph"
                    sTablaINS = "txt_palacioh"
                    sSpInsTxt = "exec TXT_PHIERRO1"
                    sSpInsOV = "exec SP_INSERT_OV_PH 0 "
                Case Else
                    sTabla = "NA"
                    sTablaINS = "NA"
                    sSpInsTxt = ""
                    sSpInsOV = ""
            End Select

            ' Delete previous file data
            sSQLCmd = "DELETE " + sTabla
            ' Emptying the staging table first means it holds only the lines read in this call.
            ExecSQL(sSQLCmd, tgtDatabase)
            ' Clearing dtArchivos here is what limits RefreshOrderGrid's per-order queries to this
            ' store.
            dtArchivos.Rows.Clear()

            ' Load INF files arrary
            If arrFiles.Length > 0 Then
                OnLoading(True)

                ' Fill INF files: num_oc, importes, items, archivos txt bandera
                lLoop = 1
                lFiles = arrFiles.Length
                For Each oArchINF As System.IO.FileInfo In arrFiles
                    lOVTotal = 0
                    sNumOC = ""

                    sName = oArchINF.FullName
                    sFileName = oArchINF.Name
                    ' Reads the whole file once only to get its line count, which is the progress
                    ' denominator.
                    lEnd1 = System.IO.File.ReadAllLines(oArchINF.FullName).Length

                    oFile = New FileStream(sName, FileMode.Open, FileAccess.Read)
                    oReader = New StreamReader(oFile)

                    sData = oReader.ReadLine

                    lInit1 = 1
                    Do While Not IsNothing(sData)
                        ' Lines of 12 characters or fewer are skipped entirely: nothing is
                        ' inserted and progress is not updated.
                        If sData.Length > 12 Then
                            sLine = sData
                            lTxtFoundLn = InStr(sLine, strDelimiter)

                            ' Datos OC: 1)Renglón TXT, 2)Num OC, 3)Fecha, 4)Fecha Venc.
                            If blNumOC Then lIdxOC = lTxtFoundLn
                            ' A line whose first delimiter falls elsewhere is a detail line. It
                            ' goes straight to the insert below, governed by the current value of
                            ' bdWriteFile.
                            If lTxtFoundLn = lIdxOC Then
                                sField = Mid(sLine, 1, lTxtFoundLn - 1)
                                ' For this code the order number is stored with a leading zero,
                                ' both here and, for new orders, in the inserted line.
                                If asCode = "HEB" Then sField = "0" + sField
                                ' Consecutive lines with the same order number trigger only one
                                ' lookup.
                                If sField <> sNumOC Then
                                    sNumOC = sField
                                    sSQLCmd = "select count(*) from " + sTablaINS + " where num_ped = '" + Replace(sNumOC, "'", "''") + "'"
                                    ' True when sTablaINS has no row for this order. bdWriteFile
                                    ' then governs every following line until another order number
                                    ' appears, and it is not reset between files.
                                    bdWriteFile = CInt(GetDataSQL(sSQLCmd, tgtDatabase)) = 0
                                    If bdWriteFile Then
                                        Dim cf As Boolean = True
                                        Select Case asCode
                                            Case "CTF"
                                                ' For this code, a header line containing &CS&, &EA&
                                                ' or &GRM& is not added to dtArchivos, though its
                                                ' lines are still inserted. The sum of the InStr
                                                ' results is zero only when none of them occurs.
                                                cf = InStr(sData, "&CS&") + InStr(sData, "&EA&") + InStr(sData, "&GRM&") = 0
                                            Case "HEB"
                                                sData = "0" + sData
                                        End Select
                                        If cf Then
                                            ' Fill Global Summary Info and Grid # 1
                                            drCurrFile = dtArchivos.NewRow
                                            drCurrFile(0) = oArchINF.Name
                                            drCurrFile(1) = sNumOC

                                            ' Skips past the order number, its delimiter and any
                                            ' lNextDel characters to reach the order date field.
                                            sLine = Mid(sLine, lTxtFoundLn + lNextDel + 1)  ' Fecha
                                            lTxtFoundLn = InStr(sLine, strDelimiter)
                                            sField = Mid(sLine, 1, lTxtFoundLn - 1)
                                            ' A six-digit yyMMdd date gets a "20" prefix to form
                                            ' yyyyMMdd, then is rearranged into dd/MM/yyyy. CDate
                                            ' parses that text under the current culture.
                                            If Len(sField) = 6 Then sField = "20" + sField
                                            sField = Mid(sField, 7, 2) + "/" + Mid(sField, 5, 2) + "/" + Mid(sField, 1, 4)
                                            drCurrFile(2) = CDate(sField)

                                            ' The campaign start date field is skipped without
                                            ' being parsed.
                                            sLine = Mid(sLine, lTxtFoundLn + 1)             ' Fecha Inic. campaña
                                            lTxtFoundLn = InStr(sLine, strDelimiter)

                                            sLine = Mid(sLine, lTxtFoundLn + 1)             ' Fecha Vencimiento
                                            lTxtFoundLn = InStr(sLine, strDelimiter)
                                            sField = Mid(sLine, 1, lTxtFoundLn - 1)
                                            If Len(sField) = 6 Then sField = "20" + sField
                                            sField = Mid(sField, 7, 2) + "/" + Mid(sField, 5, 2) + "/" + Mid(sField, 1, 4)
                                            drCurrFile(3) = CDate(sField)
                                            dtArchivos.Rows.Add(drCurrFile)
                                            lOVTotal = lOVTotal + 1
                                        End If
                                    End If
                                    ' After the first new order, the delimiter position found for
                                    ' the blNumOC codes stays fixed for the rest of the call.
                                    blNumOC = False
                                End If
                            End If

                            If bdWriteFile Then
                                ' Each line is stored with '0' as the second column, and its
                                ' single quotes are doubled.
                                sSQLCmd = "Insert " + sTabla + " values ('" + Replace(sData, "'", "''") + "', '0')"
                                ExecSQL(sSQLCmd, tgtDatabase)
                                ' A written line containing strSkipString reads the next line
                                ' directly. lInit1 is then not incremented, so the bar may not
                                ' reach 100.
                                If InStr(sData, strSkipString) > 0 Then
                                    sData = oReader.ReadLine
                                    Continue Do
                                End If
                            End If
                        End If

                        MtrProgBar.Value = (lInit1 / lEnd1) * 100
                        lInit1 += 1

                        ' Read next line
                        sData = oReader.ReadLine
                    Loop

                    ' Closing the reader also closes oFile, which has to happen before the
                    ' File.Move below.
                    oReader.Close()
                    oReader.Dispose()

                    ' The store's insert procedure runs only if at least one order from this file
                    ' went into dtArchivos.
                    If lOVTotal > 0 Then
                        ' Execute SP ==> Insert OV from block "sTabla"
                        ExecSQL(sSpInsTxt, tgtDatabase)
                    End If

                    ' Backup Files and Clean Server Folder
                    strFileBkpDir = asFilesPath + "\Respaldo\" + DateTime.Now.ToString("yyyyMM")
                    ' The backup path is a Respaldo subfolder of the store folder, one per year
                    ' and month, created on first use.
                    If Not Directory.Exists(strFileBkpDir) Then
                        Directory.CreateDirectory(strFileBkpDir)
                    End If
                    ' For example, A.INF processed at 14:05 becomes yyyyMMdd_1405_A.txt. Replace
                    ' is case-sensitive, so a lowercase .inf extension is left as it is.
                    sFileName = DateTime.Now.ToString("yyyyMMdd") + "_" + DateTime.Now.ToString("HHmm") + "_" + oArchINF.Name
                    File.Move(oArchINF.FullName, strFileBkpDir + "\" + Replace(sFileName, ".INF", ".txt"))

                    MtrProgBar.Value = (lLoop / lFiles) * 100
                    lLoop += 1
                Next ' Archivo INF

                ' Runs once per call in DATAMART, after all files. RefreshOrderGrid then reads
                ' DATAMART..ORDERS_TXT for the new orders.
                ExecSQL("dm_insert_ORDERS_TXT", "DATAMART")

                OnLoading(False)
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Covers an exception thrown while reading. On the normal path the reader was already
            ' disposed.
            If oReader IsNot Nothing Then oReader.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Loads one day's supplier CSV, shows its rows, inserts them through Insert_FactProv and
    ''' writes a bitacora entry. It then shows the last week of those entries. strTime is logged as
    ''' the run label and becomes "MANUAL" when a reprocess date is checked.
    ''' </summary>
    Private Sub Carga_ResguardosProv(strTime As String)
        Dim strResguardoDir As String = FolderPathBox.Text
        Dim strSQLCmd As String
        Dim strFileName As String
        Dim strFileAttr As String
        Dim strFileFullName As String
        Dim lLoadRows As Integer
        Dim lTotalRows As Integer
        Dim sbdtResguardos As New System.Data.DataTable
        Dim sbdtCount As New DataTable
        Dim oConn As OleDbConnection = Nothing

        Try
            ' Removes this load's log entries whose "Last Date" is today or later, so a rerun's
            ' entry replaces them. valor_ant is written as 'Last Date: yyyy-MM-dd', and the
            ' 11-character prefix puts the date at characters 12 to 21. yyyy-MM-dd strings sort in
            ' date order, so the text comparison >= works.
            strSQLCmd = "delete bitacora where tipo = 'RFSH' and nombre = 'FACTURAS_PROV' and segmento = 'RESGUARDOS' " +
                        "   and substring(valor_ant, 1, 10) = 'Last Date:' and trim(substring(valor_ant, 12, 10)) >= replace(convert(varchar, getdate(), 111), '/', '-')"
            ExecSQL(strSQLCmd, Nothing)

            ' A checked date picker selects an earlier file to reprocess; otherwise today's file
            ' is used.
            If DTPReprocesaFP.Checked Then
                strFileName = Format(DTPReprocesaFP.Value, "yyyy-MM-dd")
                strTime = "MANUAL"
            Else
                strFileName = Format(Today, "yyyy-MM-dd")
            End If
            Dim DFTP As New DescargaFTP
            ' The file is downloaded to a fixed folder but then looked for under FolderPathBox.
            ' Both must point to the same place for the load to happen.
            DFTP.DownloadFile("ftp://ftp.supplier.example/resguardos/inf_proveedores-" + strFileName + ".csv", "ftpuser@supplier.example", "<FTP_PASSWORD>", "\\192.168.1.194\Programs\CUSTOM\CrearCxP\Dalrirel 2019\Relacion FAC Resg\resguardos")

            strFileFullName = strResguardoDir + "\inf_proveedores-" + strFileName + ".csv"
            ' If the file is missing, nothing is loaded or logged, but the summary and the
            ' FACTPROV email still run.
            If File.Exists(strFileFullName) Then
                Dim srcFileINF As FileInfo = My.Computer.FileSystem.GetFileInfo(strFileFullName)
                lLoadRows = 0
                strFileAttr = "inf_proveedores#csv"
                ' The dated file is copied over a fixed name so the query can always use the same
                ' table name. In Jet text syntax "#" stands for the dot, so [inf_proveedores#csv]
                ' reads inf_proveedores.csv.
                File.Copy(srcFileINF.FullName, srcFileINF.DirectoryName + "\" + Replace(strFileAttr, "#", "."), True)

                ' The data source is the folder itself, and each file in it acts as a table.
                Dim strConnectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Extended Properties=Text;Data Source=" + strResguardoDir
                oConn = New OleDbConnection(strConnectionString)
                oConn.Open()
                strSQLCmd = "Select COUNT(*) As Expr1 FROM [" + strFileAttr + "]"
                Dim cmdCount As New OleDbCommand(strSQLCmd, oConn)
                Dim daCount As New OleDbDataAdapter(cmdCount)
                daCount.Fill(sbdtCount)
                lTotalRows = sbdtCount.Rows(0).Item(0)
                ' An empty file skips the detail load and the insert, so the log records 0 new
                ' rows.
                If lTotalRows > 0 Then
                    strSQLCmd = "Select F1, F2, F3, F4 FROM [" + strFileAttr + "] ORDER BY 1"
                    Dim cmdDetail As New OleDbCommand(strSQLCmd, oConn)
                    Dim daDetail As New OleDbDataAdapter(cmdDetail)
                    daDetail.Fill(sbdtResguardos)
                    MtrGrid3.DataSource = sbdtResguardos
                    MtrGrid3.DataMember = sbdtResguardos.ToString
                    MtrGrid3.AutoResizeColumns()
                    MtrGrid3.Refresh()

                    ' Passes the date as yyyyMMdd and gets back the count that is logged as new
                    ' rows.
                    lLoadRows = Insert_FactProv(Replace(strFileName, "-", ""))
                End If

                oConn.Close()

                ' Writes the entry that the delete at the top matches on. Quotes in the file names
                ' and in strTime are doubled.
                strSQLCmd = "exec dm_bitacora 'RFSH', 'FACTURAS_PROV', 'RESGUARDOS', '" + Replace(srcFileINF.Name, "'", "''") + "', '" + Replace(srcFileINF.DirectoryName, "'", "''") + "', '" + Replace(strTime, "'", "''") + "', " + "'New rows: " + CStr(lLoadRows) + "', 'Last Date: " + strFileName + "'"
                ExecSQL(strSQLCmd, Nothing)
            End If

            ' Get Summary Log Info
            strSQLCmd = "select fecha, nombre, segmento, clave as archivo, columna as hora, valor as procesados, valor_ant as total " +
                        "  from bitacora b, " +
                        "       (select id from bitacora where fecha >= dateadd(dd, -7, getdate()) and tipo = 'RFSH' and nombre = 'FACTURAS_PROV' and segmento = 'RESGUARDOS') c " +
                        " where b.id = c.id order by clave desc"
            ' Shows every log row of this load type from the last seven days, newest file first.
            TabularMetroGrid(MtrGrid3, strSQLCmd, MetroFramework.Drawing.MetroPaint.GetStyleColor(Style), Nothing, Nothing, Nothing)
            MtrGrid3.AutoResizeColumns()

            ' The email task is not awaited, and it is started on every run, whether or not a file
            ' was found.
            Dim tskFactProv As Task(Of Boolean) = SMTPEmailSend("FACTPROV", 0, Nothing, Nothing)

            MLblLast.Text = "Ult. Ejec. = " + Format(Now(), "HH:mm")
        Catch ex As Exception
            Throw
        Finally
            ' Disposes the connection even if the load threw after it was opened.
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Sub

End Class
