Imports MetroFramework.Controls
Imports System.Threading

Partial Public Class MonitorOC
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Builds and mails one daily sales report per key for a report type. It first fixes the report
    ''' start date. It then loads the list of keys for strType. For each key it builds a
    ''' type-specific query, shows the result in MtrGrid3, calls SMTPEmailSend with the key and its
    ''' name, and advances MtrProgBar. Any exception is rethrown to the caller.
    ''' </summary>
    Private Sub VentasDia(strType As String)
        Try
            Dim qryStr, strAgente, strClave As String
            Dim rsData As DataTable
            Dim li_Pos, li_Tot As Integer
            ' TOP 3 takes the three latest calendario dates up to now whose dia_sem is not 6 or 7,
            ' and min() keeps the oldest of them. If the latest such dates are D1 > D2 > D3, the
            ' result is D3. Queries compare this string with ORDDATE after convert(dec(9,0)), and
            ' with fecha_oc directly as text.
            Dim strFchIniSem As String = GetDataSQL("select min(strfecha) as fch_3d from (select TOP 3 strfecha from calendario where fecha <= getdate() and dia_sem not in (6,7) order by 1 desc) d ", Nothing)

            ' "AGE" derives its keys from the orders themselves. "MOD" and "ECOMM" read a fixed
            ' estructura group, and any other value falls to the Case Else group. Every branch
            ' must return the columns clave and agente, because the loop reads them by name.
            Select Case strType
                Case "AGE"
                    ' Lists each SALESPER1 with at least one order since the start date, leaving
                    ' out three fixed codes and customers in the active 'MOD' catalog. The name is
                    ' looked up in ARSAP of tgtDatabase, so the same code maps to its employee
                    ' name.
                    qryStr = "select SALESPER1 as clave, (select rtrim(NAMEEMPL) from " & tgtDatabase & "..ARSAP where CODESLSP = v.SALESPER1) as agente " &
                             "  from ORDERS_HDR v " &
                             " where v.SALESPER1 NOT IN ('V0000014', 'V0000026', 'V0000135') " &
                             "   and CUSTOMER NOT IN (select clave from catalogos where tipo = 'MOD' and estatus = 1) " &
                             "   and ORDDATE >= convert(dec(9,0), '" & strFchIniSem & "') " &
                             " group by SALESPER1"
                Case "MOD"
                    qryStr = "select clave, nombre as agente from estructura where estr_id = 49"
                Case "ECOMM"
                    qryStr = "select clave, nombre as agente from estructura where estr_id = 11"
                Case Else
                    qryStr = "select clave, nombre as agente from estructura where estr_id = 45"
            End Select

            ' When no keys come back, the loop body never runs. The progress bar is still reset
            ' and the last-run label is still stamped.
            rsData = DataTableSQL(qryStr, Nothing)
            li_Tot = rsData.Rows.Count
            For li_Pos = 0 To li_Tot - 1 Step 1
                strClave = rsData.Rows(li_Pos)("clave").ToString()
                strAgente = rsData.Rows(li_Pos)("agente").ToString()
                ' Chooses the per-key report query. It branches on the same strType as the key
                ' list above, so a new type needs a case in both Select blocks.
                Select Case strType
                    Case "AGE"
                        ' Detail rows are combined with one total row per ORDDATE, whose cliente
                        ' holds the formatted sum of GRCBASE1 and WINBASE1. Within a date, ORDER
                        ' BY 7, 8 puts the total first, because its factura and evidencia are
                        ' empty strings. The detail factura appends a business-day lag: the count
                        ' of qualifying calendario dates from order to invoice, minus one. An
                        ' invoice on the next qualifying day counts 2 - 1 = 1 and shows " (+1d)".
                        qryStr = "select ORDDATE as fecha_ov, '(' + CUSTOMER + ') ' + dbo.fnRazonSoc(BILNAME) + ', ' + case when len(SHIPTO) = 0 then SHPLOCATION else dbo.fnRazonSoc(SHPNAME) end as cliente, " &
                            "       ltrim(replace(REFERENCE, 'PEDIDO MSTR', '')) as MSTR, replace(ORDNUMBER, 'ORD000000', '') + ' {' + convert(varchar(3), ITEMS) + '}' as num_ov, " &
                            "       case when GRCBASE1 = 0 then null else GRCBASE1 end as aba, case when WINBASE1 = 0 then null else WINBASE1 end as vin, " &
                            "       case when INVNUMBER is null then [STATUS] else replace(INVNUMBER, 'FAC000000', '')" &
                            "        + case when INVDATE is null or ORDDATE = INVDATE then ''" &
                            "               else ' (+' + convert(varchar, (select count(*) - 1 from calendario where strfecha between convert(char(8), ORDDATE) and convert(char(8), INVDATE) and dia_sem not in (6,7))) + 'd)' end end as factura, " &
                            "       case when len(EVIDENCE) = 0 then 'Resg: ' + convert(varchar, SHIPMENT) else EVIDENCE end as evidencia  " &
                            " from ORDERS_HDR " &
                            " where SALESPER1 = '" & Replace(strClave, "'", "''") & "'" &
                            "    and ORDDATE >= convert(dec(9,0), '" & strFchIniSem & "') " &
                            " UNION select ORDDATE, '(TOTAL) ====== ' + dbo.fnFmtAmnt(SUM(GRCBASE1) + SUM(WINBASE1), '$') + ' ======' as cliente, " &
                            "       '' as MSTR, '====== (' + convert(varchar, count(*)) + ')' as cant_ov, SUM(GRCBASE1) as sum_aba, SUM(WINBASE1) as sum_vin, '' as factura, '' as evidencia  " &
                            " from ORDERS_HDR " &
                            " where SALESPER1 = '" & Replace(strClave, "'", "''") & "'" &
                            "    and ORDDATE >= convert(dec(9,0), '" & strFchIniSem & "') " &
                            " group by ORDDATE " &
                            " order by 1 DESC, 7, 8"

                    ' Only today's snapshot rows are removed, so rerunning on the same day
                    ' replaces them while earlier days stay as history. None of the MOD statements
                    ' use strClave, so every key pass rebuilds the same snapshot.
                    Case "MOD"
                        qryStr = "delete hist_seguim_vtas where CAST(fecha_reg as date) = CAST(getdate() as date)"
                        ExecSQL(qryStr, "DATAMART")

                        ' Each distinct origin/PO in ORDERS_TXT is matched to gestion_oc and
                        ' ORDERS_HDR on the first three characters of tienda/SOURCE plus the PO
                        ' number. dias_oc shows the days from fecha_oc to fecha_canc in braces.
                        ' dias_ov and dias_fac are empty on a zero difference and " (+Nd)"
                        ' otherwise; an order entered two days after ORDERDATE gets " (+2d)".
                        ' Because the joins are outer, a PO with no order is still inserted, with
                        ' null order columns.
                        qryStr = "INSERT hist_seguim_vtas (tipo, fecha_oc, origen, num_oc, num_ov, serv, aba, vin, factura, pre_ruta, cita, evidencia) " &
                            "select distinct 'OC' as tipo, t.fecha_oc + t.dias_oc as fecha_oc, " &
                            "       t.origen, t.num_oc, " &
                            "       RIGHT(v.ORDNUMBER, 6) + p.dias_ov as num_ov, " &
                            "       convert(char(3), g.pcnt_oc) as serv, " &
                            "       case when v.GRCBASE1 = 0 then null else v.GRCBASE1 end as aba, " &
                            "       case when v.WINBASE1 = 0 then null else v.WINBASE1 end as vin, " &
                            "       RIGHT(v.INVNUMBER, 6) + q.dias_fac as factura, v.SHPROUTE as pre_ruta, " &
                            "       replace(substring(convert(varchar, v.SHIPDATE, 106), 1, 6), ' ', '') + ' ' + substring(convert(varchar, v.SHIPDATE, 108), 1, 5) as cita, " &
                            "       case when len(v.EVIDENCE) = 0 then 'Resg: ' + convert(varchar, v.SHIPMENT) else v.EVIDENCE end as evidencia " &
                            "  from (select origen, num_oc, fecha_oc, ' {' + convert(varchar(3), DATEDIFF(dd, cast(fecha_oc as date), cast(fecha_canc as date))) + '}' as dias_oc, " &
                            "               fecha_reg " &
                            "           from ORDERS_TXT " &
                            "         group by origen, num_oc, fecha_oc, fecha_canc, fecha_reg) t " &
                            "       LEFT OUTER JOIN gestion_oc g ON left(g.tienda, 3) = t.origen and g.num_oc = t.num_oc " &
                            "       LEFT OUTER JOIN (select [SOURCE], PONUMBER, ORDNUMBER, GRCBASE1, WINBASE1, INVNUMBER, SHPROUTE, SHIPDATE, SHIPMENT, EVIDENCE " &
                            "                          from ORDERS_HDR) v ON left(v.[SOURCE], 3) = t.origen and v.PONUMBER = t.num_oc " &
                            "       LEFT OUTER JOIN (select [SOURCE], PONUMBER, " &
                            "                               case when DATEDIFF(dd, cast(cast(ORDERDATE as char(8)) as date), cast(cast(ORDDATE as char(8)) as date))= 0 then '' " &
                            "                                    else ' (+' + convert(varchar(3), DATEDIFF(dd, cast(cast(ORDERDATE as char(8)) as date), cast(cast(ORDDATE as char(8)) as date))) + 'd)' end as dias_ov " &
                            "                          from ORDERS_HDR) p ON left(p.[SOURCE], 3) = t.origen and p.PONUMBER = t.num_oc " &
                            "       LEFT OUTER JOIN (select [SOURCE], PONUMBER, " &
                            "                               case when DATEDIFF(dd, cast(cast(ORDDATE as char(8)) as date), cast(cast(cast(INVDATE as char(8)) as char(8)) as date))= 0 then '' " &
                            "                                    else ' (+' + convert(varchar(3), DATEDIFF(dd, cast(cast(ORDDATE as char(8)) as date), cast(cast(cast(INVDATE as char(8)) as char(8)) as date))) + 'd)' end as dias_fac " &
                            "                          from ORDERS_HDR) q ON left(q.[SOURCE], 3) = t.origen and q.PONUMBER = t.num_oc " &
                            " where t.fecha_oc >= '" & strFchIniSem & "' "
                        ExecSQL(qryStr, "DATAMART")

                        ' The m subquery finds the newest hist_id per origin/PO. Origin, PO and
                        ' date are shown only on that newest row and left null on older rows.
                        ' Ordering by hist_id DESC puts the newest row first, so each group shows
                        ' its identifying cells on its top line. The ISNUMERIC test keeps a row
                        ' only when num_ov is empty or numeric as a whole string.
                        qryStr = "select case when h.hist_id = m.max_id then h.origen else null end as origen, " &
                            "       case when h.hist_id = m.max_id then h.num_oc else null end as num_oc, " &
                            "       case when h.hist_id = m.max_id then h.fecha_oc else null end as fch_oc, " &
                            "       replace(substring(convert(varchar, h.fecha_reg, 106), 1, 6), ' ', '') + ' ' + substring(convert(varchar, h.fecha_reg, 108), 1, 5) as fch_reg, " &
                            "       h.num_ov, NULLIF(h.serv, 0) as serv, h.aba, h.vin, h.factura, " &
                            "       isnull(h.cita, '') + case when h.evidencia is null then '' else case when h.cita is null then '' else ', ' end + h.evidencia end as cita_evd " &
                            "  from hist_seguim_vtas h " &
                            "  left outer join (select origen, num_oc, max(hist_id) as max_id " &
                            "                     from hist_seguim_vtas where LEFT(fecha_oc, 8) >= '" & strFchIniSem & "' " &
                            "                    group by origen, num_oc) m ON m.origen = h.origen and m.num_oc = h.num_oc " &
                            " where LEFT(h.fecha_oc, 8) >= '" & strFchIniSem & "' and (isnull(h.num_ov, '') = '' or ISNUMERIC(h.num_ov) = 1) " &
                            " order by h.origen, h.num_oc, h.hist_id DESC"
                    Case "ECOMM"
                        ' Style 106 gives "dd mon yyyy"; the first six characters with spaces
                        ' removed leave the day and month run together. Style 108 cut to five
                        ' characters adds hours:minutes. Subquery f counts qualifying calendario
                        ' dates from ORDDATE to INVDATE, minus one, and is limited to orders from
                        ' a fixed ORDDATE onward. A zero count shows no suffix.
                        qryStr = "select replace(substring(convert(varchar, v.ENTEREDDATE, 106), 1, 6), ' ', '') + ' ' + substring(convert(varchar, v.ENTEREDDATE, 108), 1, 5) as fecha_ov, " &
                            "       substring('(' + v.CUSTOMER + ') ' + dbo.fnRazonSoc(v.BILNAME), 1, 60) as cliente, " &
                            "       replace(v.ORDNUMBER, 'ORD000000', '') + ' {' + convert(varchar(3), v.ITEMS) + '}' as num_ov, " &
                            "       case when v.GRCBASE1 = 0 then null else v.GRCBASE1 end as aba, " &
                            "       case when v.WINBASE1 = 0 then null else v.WINBASE1 end as vin, " &
                            "       replace(v.INVNUMBER, 'FAC000000', '') + case when f.dias_fac = 0 then '' else ' (+' + convert(varchar, f.dias_fac) + 'd)' end as factura, " &
                            "       v.SHPROUTE as pre_ruta, " &
                            "       case when len(v.EVIDENCE) = 0 then 'Resg: ' + convert(varchar, v.SHIPMENT) else v.EVIDENCE end as evidencia " &
                            "  from ORDERS_HDR v " &
                            "       LEFT OUTER JOIN (" &
                            "           select w.[SOURCE], w.ORDNUMBER, count(*) - 1 as dias_fac " &
                            "            from calendario c, ORDERS_HDR w " &
                            "           where c.strfecha between w.ORDDATE and w.INVDATE and c.dia_sem not in (6,7) " &
                            "             and w.ORDDATE >= 20190927 group by w.[SOURCE], w.ORDNUMBER) f ON f.[SOURCE] = v.[SOURCE] and f.ORDNUMBER = v.ORDNUMBER " &
                            " where v.CUSTOMER in (select clave from catalogos where tipo = 'ECO') " &
                            "   and v.ORDDATE >= convert(dec(9,0), '" & strFchIniSem & "') " &
                            " order by 1 DESC, 3 DESC"
                    Case Else
                        ' This is the fallback report for customers outside both the MOD and ECO
                        ' catalogs, with the salesperson as an extra column. Because of that extra
                        ' column, the sort keys 8 and 9 point at pre_ruta and evidencia, one place
                        ' later than in the ECOMM query.
                        qryStr = "select convert(char(8), v.ORDDATE) as fecha_ov, " &
                            "       substring('(' + v.CUSTOMER + ') ' + dbo.fnRazonSoc(v.BILNAME), 1, 60) as cliente, v.SALESPER1 as agente, " &
                            "       replace(v.ORDNUMBER, 'ORD000000', '') + ' {' + convert(varchar(3), v.ITEMS) + '}' as num_ov, " &
                            "       case when v.GRCBASE1 = 0 then null else v.GRCBASE1 end as aba, " &
                            "       case when v.WINBASE1 = 0 then null else v.WINBASE1 end as vin, " &
                            "       replace(v.INVNUMBER, 'FAC000000', '') + case when f.dias_fac = 0 then '' else ' (+' + convert(varchar, f.dias_fac) + 'd)' end as factura, " &
                            "       v.SHPROUTE as pre_ruta, " &
                            "       case when len(v.EVIDENCE) = 0 then 'Resg: ' + convert(varchar, v.SHIPMENT) else v.EVIDENCE end as evidencia " &
                            "  from ORDERS_HDR v " &
                            "       LEFT OUTER JOIN (" &
                            "           select w.[SOURCE], w.ORDNUMBER, count(*) - 1 as dias_fac " &
                            "            from calendario c, ORDERS_HDR w " &
                            "           where c.strfecha between w.ORDDATE and w.INVDATE and c.dia_sem not in (6,7) " &
                            "             and w.ORDDATE >= 20190927 group by w.[SOURCE], w.ORDNUMBER) f ON f.[SOURCE] = v.[SOURCE] and f.ORDNUMBER = v.ORDNUMBER " &
                            " where v.CUSTOMER not in (select clave from catalogos where tipo in ('MOD', 'ECO')) " &
                            "   and v.ORDDATE >= convert(dec(9,0), '" & strFchIniSem & "') " &
                            " order by 1 DESC, 8, 9"
                End Select

                ' The grid is filled before the mail call on each pass, so the grid contents at
                ' send time belong to the current key.
                TabularMetroGrid(MtrGrid3, qryStr, MetroFramework.Drawing.MetroPaint.GetStyleColor(Me.Style), Nothing, Nothing, Nothing)
                MtrGrid3.AutoResizeColumns()

                Call SMTPEmailSend("VENTASDIA", 0, strAgente, strClave)
                ' The / operator gives a Double, which CInt rounds. With 3 keys the values are 0,
                ' 33 and 67, so the bar never reaches 100 inside the loop.
                MtrProgBar.Value = CInt(li_Pos / li_Tot * 100)
            Next

            MtrProgBar.Value = 0
            MLblLast.Text = "Ult. Ejec. = " & Format(Now, "HH:mm")

        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace, and the caller
            ' decides how to report it.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies provider invoice rows shown in MtrGrid3 into prov_fact_resg and returns how many were
    ''' inserted. Columns 1, 2 and 3 of the grid's DataTable are read as RFC, folio and amount. A
    ''' row is inserted only when no record with that same triple exists. The DataSource must be a
    ''' DataTable, or DirectCast throws.
    ''' </summary>
    Private Function Insert_FactProv(FchArchivo As String) As Integer
        Dim dtGrid As DataTable = DirectCast(MtrGrid3.DataSource, DataTable)
        Dim qryStr, strRFC, strFolio, strResg As String
        Dim li_cnt, li_Tot, li_Pos, li_Act As Integer
        Try
            li_Tot = dtGrid.Rows.Count : li_cnt = 0 : li_Pos = 0
            For Each dtRow As DataRow In dtGrid.Rows
                strRFC = dtRow(1).ToString() : strFolio = dtRow(2).ToString() : strResg = dtRow(3).ToString()
                ' The amount is parsed and written back with the invariant culture, so the SQL
                ' literal always uses "." whatever the machine's culture. Float allows a sign, a
                ' decimal point and an exponent but no thousands separator: "1.2E3" becomes
                ' "1200", while "1,5" or an empty cell throws. Rows inserted before that point are
                ' kept.
                strResg = Decimal.Parse(strResg.Trim(), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
                qryStr = "select count(*) from prov_fact_resg where prov_rfc = '" & Replace(strRFC, "'", "''") & "' and prov_folio = '" & Replace(strFolio, "'", "''") & "' and prov_resg = " & strResg
                li_Act = CInt(GetDataSQL(qryStr, tgtDatabase))
                ' The existence check runs before the insert, so loading the same file twice adds
                ' nothing new. The return value counts only the rows actually inserted.
                If li_Act = 0 Then
                    qryStr = "insert prov_fact_resg (prov_rfc, prov_folio, prov_resg, prov_estado, fecha_archivo) " &
                              " values ('" & Replace(strRFC, "'", "''") & "', '" & Replace(strFolio, "'", "''") & "', " & strResg & " , '0', '" & Replace(FchArchivo, "'", "''") & "')"

                    ExecSQL(qryStr, tgtDatabase)
                    li_cnt += 1

                End If
                ' The bar is set before li_Pos advances, so the first row shows 0 and the last
                ' shows just under 100.
                MtrProgBar.Value = CInt(li_Pos / li_Tot * 100)
                ' Selecting grid row li_Pos assumes grid row i shows table row i, so the grid must
                ' not be sorted or filtered.
                MtrGrid3.CurrentCell = MtrGrid3.Item(0, li_Pos)

                li_Pos += 1
            Next

            MtrProgBar.Value = 0
            Return li_cnt

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Pauses while keeping the UI responsive, in 10 ms sleeps with DoEvents between them. The loop
    ''' is inclusive, so seconds*100+1 passes run; 3 seconds gives 301 sleeps. A value of 0 still
    ''' sleeps once.
    ''' </summary>
    Private Sub wait(ByVal seconds As Integer)
        Dim li_Tot As Integer = seconds * 100
        For i As Integer = 0 To li_Tot
            Thread.Sleep(10)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Returns "name &lt;address&gt;" strings for a mail job, in the order the query sorts them.
    ''' For the three monitor jobs, li_Tot = 0 narrows the configuracion rows to ref_id = 2, and any
    ''' other count takes every ref_id &gt; 0.
    ''' </summary>
    Public Function RetrieveMailAccounts(ObjName As String, li_Tot As Integer, Optional strNombre As String = Nothing, Optional strClave As String = Nothing) As ArrayList
        Dim arrList As New ArrayList
        Dim qryStr, strReq As String
        Dim rsAccounts As DataTable

        Select Case ObjName
            Case "MONITOR_OC", "MONITOR_PEDIMENTOS", "MONITOR_DESGLOSE"
                If li_Tot = 0 Then strReq = "ref_id = 2" Else strReq = "ref_id > 0"
            Case Else
                strReq = "ref_id > 0"
        End Select

        qryStr = ""
        ' For the daily sales job, a key containing "V0000" gets three parts: the given name with
        ' that key's estructura address as req 0, then the job's CCO entries. The query text ends
        ' in UNION so that the copies added below join on.
        If ObjName = "MONITOR_VENTASDIA" Then
            If InStr(strClave, "V0000") > 0 Then
                qryStr = "select '" & Replace(strNombre, "'", "''") & "' + ' <' + descrip + '>' as email, 0 as req " &
                         "  from estructura " &
                         " where clave = '" & Replace(strClave, "'", "''") & "' " &
                         " UNION " &
                         " select descrip + ' <' + rtrim(valor) + '>' as email, req " &
                         "  from configuracion " &
                         " where tipo = 'CCO' and nombre = '" & ObjName & "' and " & strReq & " UNION  "
            End If

            ' Copy recipients whose regla equals the key are always added, with req 99. ORDER BY 2
            ' sorts on req, so the addressee comes first and these copies come last.
            qryStr += "select descrip + ' <' + rtrim(valor) + '>' as email, 99 as req " &
                      "  from configuracion " &
                      " where tipo = 'CCP' and nombre = 'COPIA_VENTASDIA' and req = 1 and regla = '" & Replace(strClave, "'", "''") & "' " &
                      " order by 2"
        Else
            ' For every other job, EML entries are forced to req 99 and sort after the CCP
            ' entries, which keep their own req order.
            qryStr = "select * from (select descrip + ' <' + rtrim(valor) + '>' as email, case when tipo = 'EML' then 99 else req end as req " &
                      "  from configuracion " &
                      " where tipo in ('EML', 'CCP') and nombre = '" & ObjName & "' and " & strReq & "     " &
                     ") d order by req"
        End If

        rsAccounts = DataTableSQL(qryStr, Nothing)

        ' Only the first column, the formatted address, is returned.
        For Each dtRow As DataRow In rsAccounts.Rows
            arrList.Add(dtRow(0).ToString())
        Next

        Return arrList
    End Function

    ''' <summary>
    ''' Renders dtObject as a styled HTML table for mail and leaves out the TIENDA column. Each row
    ''' is marked by its ARCHIVO_INF value: cells use th when it lacks ".INF" and td when it has it.
    ''' InStr is case-sensitive here. A missing ARCHIVO_INF column makes the row lookup throw.
    ''' </summary>
    Public Function EmailBodyOC(ByRef dtObject As DataTable, TaskName As String) As String
        Dim strValue As String
        Try
            Dim strTag As String
            Dim strbld As New Text.StringBuilder
            strbld.AppendLine(
                    "<!DOCTYPE html>  <html>   " &
                              " <h1 style=" & """" & "font-size: 16.0pt;" & "font-" &
                              "family:arial;" & "color:#191970;" & """" & ">" & TaskName & " - " & Format(Now, "dd/MM/yyyy HH:mm") & "</h1>" & "<head>   " &
                              " <style>      " &
                              " table {         " &
                              " font-family: Consolas, Arial; font-size:10.0pt; border-collapse: collapse; width: 85%;}" &
                              "      td, th {         " &
                              " border: 1px solid #B0C4DE; text-align: left; padding: 8px; white-space: nowrap; }" &
                              "      tr:nth-child(even) {         " &
                              " background-color: #DDDDDD; }   " &
                              "</style> " &
                          "</head> ")
            strbld.AppendLine("<body>    <table>    <tr background-color#D3D3D3> ")
            For Each dtCol As DataColumn In dtObject.Columns
                If dtCol.ColumnName = "TIENDA" Then
                Else
                    strbld.AppendLine("<th>" & dtCol.ColumnName & "</th>")
                End If
            Next
            strbld.AppendLine("</tr>")
            For Each dtRow As DataRow In dtObject.Rows
                strbld.AppendLine("<tr>")
                For Each dtCol As DataColumn In dtObject.Columns
                    If dtCol.ColumnName = "TIENDA" Then
                    Else
                        Dim archivo_inf As String = dtRow("ARCHIVO_INF").ToString()
                        strValue = dtRow.Item(dtCol.ColumnName).ToString()
                        strTag = IIf(InStr(archivo_inf, ".INF") = 0, "th", "td")
                        strbld.AppendLine("<" & strTag & ">" & strValue & "</" & strTag & ">")
                    End If
                Next
                strbld.AppendLine("</tr>")
            Next
            strbld.AppendLine("</table></body></html>")
            Return strbld.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Renders every column of dtObject as a plain HTML table. The heading carries strFecha, or the
    ''' current time when strFecha is Nothing.
    ''' </summary>
    Public Function EmailBodyGrid(ByRef dtObject As DataTable, asInternalTitle As String, Optional strFecha As String = Nothing) As String
        Dim strTag, strValue As String
        Try
            Dim strbld As New Text.StringBuilder
            strbld.AppendLine(
                  "<!DOCTYPE html>  <html>    <h1 style=" & """" & "font-size:9.0pt;" & "font-family:Arial;" & "color:#191970;" & """" & ">" & asInternalTitle & " - " & IIf(IsNothing(strFecha), Format(Now, "dd/MM/yyyy HH:mm"), strFecha) & "</h1>" &
                  "<head> " &
                    "   <style> " &
                              "      table { font-family: Tahoma, Arial; font-size:8.5pt; border-collapse: collapse; width: 85%; }" &
                              "      td, th { border: 1px solid #B0C4DE; text-align: left; padding: 8px; white-space: nowrap; }" &
                              "      tr:nth-child(even) { background-color: #f2f2f2; }" &
                              "      tr:hover { background-color: #ddd; }" &
                              "   </style> " &
                    "</head> ")

            strbld.AppendLine("<body>    <table>    <tr background-color#D3D3D3> ")

            For Each col As DataColumn In dtObject.Columns
                strbld.AppendLine("<th>" & col.ColumnName & "</th>")
            Next
            strbld.AppendLine("</tr>")
            For Each row As DataRow In dtObject.Rows
                strbld.AppendLine("<tr>")
                For curCol As Integer = 0 To (dtObject.Columns.Count - 1)
                    ' Only for the VENTASDIA title are aba and vin shown as whole numbers with
                    ' group separators, and null or zero is left blank. 1234.6 becomes "1,235"
                    ' under a culture that uses "," for groups.
                    If asInternalTitle = "VENTASDIA" Then
                        Select Case dtObject.Columns(curCol).ColumnName
                            Case "aba", "vin"
                                If IsDBNull(row.Item(curCol)) Then
                                    strValue = ""
                                Else
                                    strValue = If(CDec(row.Item(curCol)) = 0, "", Format(CDec(row.Item(curCol)), "#,##0"))
                                End If
                            Case Else
                                strValue = row.Item(curCol).ToString()
                        End Select
                    Else
                        strValue = row.Item(curCol).ToString()
                    End If
                    strTag = "td"
                    strbld.AppendLine("<" & strTag & ">" & strValue & "</" & strTag & ">")
                Next
                strbld.AppendLine("</tr>")
            Next
            strbld.AppendLine("</table></body></html>")
            Return strbld.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub MtrGrid3_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles MtrGrid3.RowPrePaint
        ' Clearing the Focus bit stops the grid from drawing the dotted focus rectangle on the
        ' current row.
        e.PaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
    End Sub

    ''' <summary>
    ''' Shows the current position as "n de m". Str puts a leading space before non-negative
    ''' numbers, so row 3 of 10 reads " 3 de  10". CurrentRow must not be Nothing.
    ''' </summary>
    Public Sub MtrRowChanged(ByRef mtrGrid As MetroGrid)
        Dim li_posn As Integer = mtrGrid.CurrentRow.Index + 1
        MLblRows.Text = Str(li_posn) & " de " & Str(mtrGrid.Rows.Count)
    End Sub

    Private Sub MtrGrid3_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles MtrGrid3.CellEnter
        MtrRowChanged(DirectCast(sender, MetroGrid))
    End Sub

    Private Sub MtrGrid3_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles MtrGrid3.CellFormatting
        ' For the INF column, a value of 0 selects fStyle(0) and any other value selects
        ' fStyle(1). The font is applied to the whole row's default style. CInt throws on a DBNull
        ' value.
        If DirectCast(sender, MetroGrid).Columns(e.ColumnIndex).Name = "INF" Then
            Dim indice As Integer = IIf(CInt(e.Value) = 0, 0, 1)
            DirectCast(sender, MetroGrid).Rows(e.RowIndex).DefaultCellStyle.Font = New Font(DirectCast(sender, MetroGrid).DefaultCellStyle.Font, fStyle(indice))
        End If
    End Sub

    ''' <summary>
    ''' DoEvents lets the wait cursor appear at once, before long synchronous work starts.
    ''' </summary>
    Public Sub OnLoading(abFlag As Boolean)
        Application.UseWaitCursor = abFlag
        Application.DoEvents()
    End Sub

    Public Function GetConnectionString(Optional strDatabase As String = Nothing) As String
        Dim _Svr, strConn As String
        ' The server comes from the selected item's Value in MCBxDataServer, so an item must be
        ' selected.
        _Svr = MCBxDataServer.SelectedItem.Value.ToString
        ' The setting MONITOROC_DATASERVER, when set, replaces the box's server.
        If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("MONITOROC_DATASERVER")) Then _Svr = Environment.GetEnvironmentVariable("MONITOROC_DATASERVER")
        ' Only Nothing falls back to DATAMART; an empty string is passed through unchanged.
        If IsNothing(strDatabase) Then strDatabase = "DATAMART"
        ' Pooling=False makes every connection opened with this string a new physical connection.
        strConn = "Server=" & _Svr & ";Database=" & strDatabase & ";User Id=datamart;Password=<password>;Application Name=MonitorOC;Pooling=False;"
        Return strConn
    End Function

End Class
