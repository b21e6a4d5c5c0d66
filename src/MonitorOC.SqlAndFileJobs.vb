' Runs the form's data jobs, either on a schedule or from buttons: it queries SQL Server, shows
' the results in a styled MetroGrid, exports grid data to CSV and uploads it, and loads
' spreadsheet and text files into tables. Display goes through TabularMetroGrid, which styles the
' grid and calls DataTableGrid, which calls DataTableSQL. The jobs then cast the grid's DataSource
' back to a DataTable so WriteDatatableToCSVFile can export it. GetDataSQL and ExecSQL cover
' scalar and non-query statements, and each call opens and disposes its own connection built by
' GetConnectionString. Every job shares MtrGrid3, so each one replaces what the last one
' displayed, and Reportes_ANA also uses it as a buffer for spreadsheet rows. Statements are built
' by string concatenation; the spreadsheet loader passes text through EscapeSQL and numbers
' through SQLNumber.
Imports System.Data.SqlClient
Imports System.IO
Imports MetroFramework
Imports MetroFramework.Controls
Imports MetroFramework.Drawing

Partial Public Class MonitorOC
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Styles the grid as read-only, with single full-row selection, fixed row and header sizes and
    ''' a header coloured hdrColor, then binds the result of str_SQL run against asDatabase through
    ''' DataTableGrid. The styling is applied before the query runs, so a failing query still leaves
    ''' the grid restyled, and its exception reaches the caller.
    ''' </summary>
    Public Sub TabularMetroGrid(ByRef mtrGrid As MetroGrid, ByVal str_SQL As String, ByRef hdrColor As Color,
                                Optional asDatabase As String = Nothing, Optional asDataServer As String = Nothing, Optional aiPKeyArray As Integer() = Nothing)
        ' Fixed RGB colours for the horizontal grid lines and the selected row, so a selection is
        ' readable against both the white rows and the GhostWhite alternating rows.
        Dim lineColor As Color = Color.FromArgb(210, 210, 215)
        Dim selectBackColor As Color = Color.FromArgb(208, 218, 238)
        Dim selectForeColor As Color = Color.MidnightBlue
        Dim defaultForeColor As Color = Color.Black

        ' Alinear el grid a la costumbre de Metro
        With mtrGrid
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = True
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AlternatingRowsDefaultCellStyle.BackColor = Color.GhostWhite
            .BackgroundColor = Color.White
            .CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithAutoHeaderText
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .DefaultCellStyle.Font = New Font("Segoe UI", 8.25, FontStyle.Regular)
            .DefaultCellStyle.ForeColor = defaultForeColor
            .DefaultCellStyle.SelectionBackColor = selectBackColor
            .DefaultCellStyle.SelectionForeColor = selectForeColor
            ' With header visual styles on, WinForms draws the column headers in the system theme
            ' and ignores ColumnHeadersDefaultCellStyle, so this must be False for hdrColor to
            ' show.
            .EnableHeadersVisualStyles = False
            .GridColor = lineColor
            .MultiSelect = False
            .ReadOnly = True
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .RowHeadersVisible = False
            .RowTemplate.Height = 24
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .ScrollBars = ScrollBars.Both
            .ShowCellToolTips = True
            .TabIndex = 0
            ' These flags make the MetroGrid keep the colours set above rather than apply its own
            ' style colours.
            .UseCustomBackColor = True
            .UseCustomForeColor = True
        End With

        ' Header
        With mtrGrid
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .ColumnHeadersHeight = 28
            With .ColumnHeadersDefaultCellStyle
                .BackColor = hdrColor
                .ForeColor = Color.White
                .Font = New Font("Segoe UI", 8.75, FontStyle.Regular)
                ' Setting the header's selection colour to the header colour keeps a header from
                ' changing colour when it is selected.
                .SelectionBackColor = hdrColor
            End With
        End With

        ' The return value is dropped: with a grid supplied, DataTableGrid binds the table and
        ' returns Nothing.
        DataTableGrid(mtrGrid, str_SQL, asDatabase)
        ' Ya ajustado el grid sin sus columnas
        ' ahora si ajustar el despliegue
        ' de mtrGrid.Columns y ponerlo en orden a mostrar.
        ' The grid is reused across loads and AllowUserToOrderColumns is on, so column order is
        ' reset to the query's ordinal order, undoing any drag made by the user.
        For iLoop As Integer = 0 To mtrGrid.Columns.Count - 1
            mtrGrid.Columns(iLoop).DisplayIndex = iLoop
        Next
    End Sub

    ' This method populates the mtrGrid DATAGRIDVIEW with data
    ' returned by the execution of the string str_SQL query
    ' on the database strDatabase
    Public Function DataTableGrid(ByRef mtrGrid As MetroGrid, ByVal strSQL As String, Optional ByVal strDatabase As String = Nothing,
                                  Optional ByVal aintPrimaryKey() As Integer = Nothing) As DataTable

        ' Exceptions occured here will be passed-through to the called
        ' subroutine.

        Try
            Dim Key() As DataColumn
            Dim KeyBuild As Integer
            Dim dtTable As DataTable

            ' Keys are given as column ordinals. For example, {0, 2} makes columns 0 and 2 a
            ' composite primary key; an ordinal beyond the column count fails in the Columns
            ' indexer, and duplicate key values in the loaded rows make the PrimaryKey assignment
            ' throw.
            dtTable = DataTableSQL(strSQL, strDatabase)

            If Not IsNothing(aintPrimaryKey) Then
                ReDim Key(UBound(aintPrimaryKey))
                For KeyBuild = 0 To UBound(aintPrimaryKey)
                    Key(KeyBuild) = dtTable.Columns(aintPrimaryKey(KeyBuild))
                Next
                dtTable.PrimaryKey = Key
            End If

            ' You can statically bind a data grid to a datatable
            ' as follows

            If Not IsNothing(mtrGrid) Then
                mtrGrid.DataSource = dtTable
                mtrGrid.DataMember = dtTable.ToString
                ' Clearing the local makes the function return Nothing whenever a grid is
                ' supplied, so callers that need the data read mtrGrid.DataSource instead. With no
                ' grid, the filled table is returned.
                dtTable = Nothing
            End If

            DataTableGrid = dtTable
            Exit Function
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace, so the caller sees where the
            ' query actually failed.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Opens a new connection from GetConnectionString(strDatabase), fills a new DataTable with the
    ''' rows of strSQL and returns it. The Finally block disposes the connection even when Open or
    ''' Fill throws, and every exception is rethrown to the caller.
    ''' </summary>
    Public Function DataTableSQL(ByVal strSQL As String, Optional ByVal strDatabase As String = Nothing) As DataTable

        Dim dtTable As New DataTable

        Dim strDbConnection As String
        strDbConnection = GetConnectionString(strDatabase)
        ' Create Instance of Connection and Command Object
        Dim SQLConnection1 As New SqlConnection(strDbConnection)

        Try
            SQLConnection1.Open()

            ' Create Data Adapter to Retrieve Data into Datatable Object
            Dim myCommand As New SqlCommand(strSQL, SQLConnection1)
            ' A timeout of 0 lets the command wait without limit, so long reports are never cut
            ' off by the client.
            myCommand.CommandTimeout = 0

            Dim myDataAdapter As New SqlDataAdapter(myCommand)
            myDataAdapter.Fill(dtTable)

            SQLConnection1.Close()

            DataTableSQL = dtTable


        Catch cnxErr As SqlException
            Throw
        Catch ex As Exception
            Throw
        Finally
            SQLConnection1.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Runs strSQL and returns column 0 of the result as text, giving "" when there are no rows.
    ''' The loop overwrites strResult on each row, so with several rows the last one wins; a
    ''' single-row query such as select count(*) that yields 3 returns "3". A DBNull value becomes
    ''' "" through ToString.
    ''' </summary>
    Public Function GetDataSQL(ByVal strSQL As String, Optional ByVal strDatabase As String = Nothing) As String
        Dim strResult As String = ""
        Dim dtTable As New DataTable
        Dim strDbConnection As String

        strDbConnection = GetConnectionString(strDatabase)
        ' Create Instance of Connection and Command Object

        Dim SQLConnection1 As New SqlConnection(strDbConnection)

        Try
            SQLConnection1.Open()

            ' Create Data Adapter to Retrieve Data into Datatable Object
            Dim myCommand As New SqlCommand(strSQL, SQLConnection1)
            myCommand.CommandTimeout = 0

            Dim myDataAdapter As New SqlDataAdapter(myCommand)
            myDataAdapter.Fill(dtTable)
            SQLConnection1.Close()

            For Each drRow As DataRow In dtTable.Rows
                strResult = drRow.Item(0).ToString()
            Next

        Catch cnxErr As SqlException
            Throw
        Catch ex As Exception
            Throw
        Finally
            SQLConnection1.Dispose()
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows and returns ExecuteNonQuery's count. For an insert of
    ''' 5 rows that count is 5; statements that report no affected rows, such as DDL, give -1. The
    ''' connection is disposed in every case.
    ''' </summary>
    Public Function ExecSQL(ByVal strSQL As String, Optional ByVal strDatabase As String = Nothing) As Integer

        ' Returns the Count of rows=> remember to check for 0 rows !
        Dim intResult As Int32
        Dim strDbConnection As String

        strDbConnection = GetConnectionString(strDatabase)
        ' Create Instance of Connection and Command Object

        Dim SQLConnection1 As New SqlConnection(strDbConnection)


        Try
            SQLConnection1.Open()

            Dim myCommand As New SqlCommand(strSQL, SQLConnection1)
            myCommand.CommandTimeout = 0

            intResult = myCommand.ExecuteNonQuery()

            SQLConnection1.Close()

        Catch cnxErr As SqlException
            Throw
        Catch ex As Exception
            Throw
        Finally
            SQLConnection1.Dispose()
        End Try

        Return intResult

    End Function

    ''' <summary>
    ''' Lists fully paid invoices whose audit date is today, or the date picked when reprocessing is
    ''' checked. It shows them in MtrGrid3, writes them to a CSV named after that date in the folder
    ''' typed in MTxtPathFPag, and uploads the file through DescargaFTP. Only a True upload result
    ''' triggers the notification and the last-run label; any exception goes to the caller.
    ''' </summary>
    Public Sub FacturasProv_Pag(ByVal strTime As String)

        Dim strSQLStatement As String
        Dim strFilename As String
        Dim strDestFile As String
        Dim sAuditDate As String
        Dim cDescFtp As New DescargaFTP

        Try
            If DTPReprocesaFPPag.Checked Then
                ' The yyyyMMdd format gives digits only, so the value is placed in the where
                ' clause without quotes and compared as a number with AUDTDATE.
                sAuditDate = Format(DTPReprocesaFPPag.Value, "yyyyMMdd")
                strTime = "MANUAL"
            Else
                sAuditDate = Format(Today, "yyyyMMdd")
            End If

            ' Crear Cadena de Query hacia mtrGrid
            strSQLStatement = "select trim(apobl.idvend) as IDVEND, replace(trim(apibh.textven), ',', '') as NAMEVEND," &
                              " trim(apven.textstre4) as TAXCODE,trim(apobl.idinvc) as IDINVC," &
                              "        apobl.dateinvc as DATEINVC, apobl.DATEPAID, apobl.cntbtch as CNTBTCH, apobl.cntitem as CNTITEM," &
                              "apobl.AMTINVCTC, RTRIM(UPPER(APIBHO.value)) as UUID" &
                              "   from " & tgtDatabase & "..apobl," &
                              "        " & tgtDatabase & "..apibh," &
                              "        " & tgtDatabase & "..apven," &
                              "        " & tgtDatabase & "..APIBHO " &
                              " where apobl.cntbtch = apibh.cntbtch " &
                              "   and apobl.cntitem = apibh.cntitem " &
                              "   and apven.vendorid = apobl.idvend " &
                              "   and apobl.cntbtch = APIBHO.cntbtch " &
                              "   and apobl.cntitem = APIBHO.cntitem " &
                              "   and apobl.IDTRXTYPE = '12' AND apobl.swpaid = 1 AND apobl.AMTDUETC = 0 " &
                              "   and len(apven.textstre4) > 0 " &
                              "   and APIBHO.optfield in ('UUIDCFDI', 'UUIDCXP01','UUIDCXP02','UUIDCXP03','UUIDCXP04','UUIDCXP05') " &
                              "   and IDBANK not in ('COMP001') " &
                              "   and apobl.AUDTDATE =  " & sAuditDate

            ' The query joins four tables of tgtDatabase on batch and item numbers. It keeps
            ' transaction type '12' rows that are paid, with nothing due, a non-empty vendor tax
            ' code and one of the listed UUID optional fields, and it leaves out one bank. Commas
            ' are stripped from vendor names because WriteDatatableToCSVFile writes values
            ' unquoted.
            TabularMetroGrid(MtrGrid3, strSQLStatement, MetroPaint.GetStyleColor(Me.Style), Nothing, Nothing, Nothing)

            ' Formatear mtrGrid (columnas)
            MtrGrid3.AutoResizeColumns()

            ' Preparar archivo destino
            strFilename = "FacturasProvPag_" & sAuditDate & ".csv"
            ' Path.Combine adds the separator only when the folder text lacks one, so the folder
            ' may be typed with or without a trailing backslash.
            strDestFile = Path.Combine(MTxtPathFPag.Text, strFilename)

            ' The cast works because DataTableGrid bound a DataTable as the grid's DataSource. If
            ' the file is not written, the upload, e-mail and label update are all skipped.
            If WriteDatatableToCSVFile(strDestFile, CType(MtrGrid3.DataSource, DataTable)) Then
                ' Subir el archivo a su ubicacion de FTP
                If cDescFtp.UploadFile(strDestFile, "ftpuser@ftp.example", "<FTP_PASSWORD>", "ftp://ftp.example/FacProvPagadas/" & strFilename) Then
                    ' Runs only after a successful upload. A failed upload leaves the CSV on disk
                    ' and the last-run label unchanged.
                    SMTPEmailSend("FACTPROV_PAG", 0, Nothing, Nothing)

                    MLblLast.Text = "Ult. Ejec. = " & Format(Now, "HH:mm")
                End If
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Runs a stored procedure and writes its result to a time-stamped CSV in the InfResguardos
    ''' folder under the application's startup path. It then copies that file to a network share
    ''' twice, once under a fixed name and once under the stamped name, and uploads it under the
    ''' fixed name. A successful upload is followed by an e-mail, a last-run label update and a log
    ''' entry through dm_bitacora.
    ''' </summary>
    Public Sub Carga_InfResguardosFTP(ByVal strTime As String)

        Dim strSQLStatement As String
        Dim sFile As String
        Dim sRDest As String
        Dim cDescFtp As New DescargaFTP
        ' WriteAllText does not create folders, so this folder must already exist or the write
        ' throws DirectoryNotFoundException.
        Dim sPath As String = Application.StartupPath & "\InfResguardos"
        Dim sRSrc As String = "\\192.168.1.104\F\Beldavan 2020\InfResguardos"

        Try
            strSQLStatement = "exec [" & tgtDatabase & "]..sp_cons_inf_resg"

            TabularMetroGrid(MtrGrid3, strSQLStatement, MetroPaint.GetStyleColor(Me.Style), Nothing, Nothing, Nothing)

            ' Formatear mtrGrid (columnas)
            MtrGrid3.AutoResizeColumns()

            sFile = "inf_resguardos.CSV"
            ' The stamp has minute resolution, so two runs in the same minute write to the same
            ' local file and the second overwrites the first.
            sRDest = sPath & "\" & "inf_resguardos_" & Format(Now, "yyyyMMdd_HHmm") & ".CSV"

            If WriteDatatableToCSVFile(sRDest, CType(MtrGrid3.DataSource, DataTable)) Then

                Dim info As FileInfo = My.Computer.FileSystem.GetFileInfo(sRDest)
                ' Overwrite is True on both copies, so the fixed-name copy always holds the latest
                ' run and the stamped copy replaces any file of the same name.
                File.Copy(info.FullName, sRSrc & "\" & sFile, True)
                File.Copy(info.FullName, sRSrc & "\" & info.Name, True)
                ' Subir el archivo a su ubicacion de FTP
                If cDescFtp.UploadFile(info.FullName, "ftpuser@ftp.example", "<FTP_PASSWORD>", "ftp://ftp.example/resguardos/Resguardos/" & sFile) Then
                    SMTPEmailSend("RESGUARDOS_PROV", 0, Nothing, Nothing)

                    MLblLast.Text = "Ult. Ejec. = " & Format(Now, "HH:mm")
                    ' The size is logged in KB through CInt, which rounds to even: 1536 bytes
                    ' gives 1.5 and logs 2. strTime is logged as the quoted run time.
                    strSQLStatement = "exec dm_bitacora 'RESGP', 'RESGUARDOS_PROV', 'DALRIREL', 'Resguardos', " &
                                      "'Upload inf_resguardos.csv (" & CInt(info.Length / 1024) & " KB)', '" & strTime & "', '-'"
                    ExecSQL(strSQLStatement)
                End If
            End If



        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes a header line of column names and then one line per row, with values joined by
    ''' commas. Nothing is quoted, DBNull becomes an empty field and other values use CStr, so
    ''' numbers and dates follow the current culture. Returns whether the file exists after writing;
    ''' write errors surface as exceptions, not as False.
    ''' </summary>
    Public Function WriteDatatableToCSVFile(strFilePath As String, ByRef adtTable As DataTable) As Boolean

        Dim fileData As String
        Dim sbData As New Text.StringBuilder
        Dim columnas As DataColumn
        Dim filas As DataRow

        For Each columnas In adtTable.Columns
            sbData.Append(columnas.ColumnName & ",")
        Next columnas
        'Quitar la última coma y añadir un salto de línea
        sbData.Replace(",", System.Environment.NewLine, sbData.Length - 1, 1)
        'Añadir los datos
        For Each filas In adtTable.Rows
            Dim campos As Object
            For Each campos In filas.ItemArray
                ' A comma or line break inside a value is written as it is and shifts the columns
                ' of that line.
                sbData.Append(If(IsDBNull(campos), "", CStr(campos)) & ",")
            Next campos
            'Quitar la última coma y añadir un salto de línea
            sbData.Replace(",", System.Environment.NewLine, sbData.Length - 1, 1)
        Next filas
        'Guardar fichero
        fileData = sbData.ToString
        File.WriteAllText(strFilePath, fileData)

        Return File.Exists(strFilePath)

    End Function

    Private Sub MBtnANA_Click(sender As Object, e As EventArgs) Handles MBtnANA.Click
        ' A manual run passes the current time in HH:mm, the same form the scheduled runs receive
        ' as strTime.
        Reportes_ANA(Format(Now, "HH:mm"))
    End Sub

    ''' <summary>
    ''' Loads every .xlsx file in the chosen folder. Sheet 1 holds one header row per pedimento and
    ''' sheet 2 holds the detail lines; rows already stored are skipped, some detail lines also add
    ''' ranges to pedimentos_marb, and each processed file is moved to Procesado and summarised by
    ''' e-mail. When the folder has no .xlsx files, a notification with 0 is sent. An error stops
    ''' the loop and shows a message box, while files already moved stay moved.
    ''' </summary>
    Public Sub Reportes_ANA(ByVal strTime As String)
        Dim excel As New ExcelUtils
        Dim strSheetName As String
        ' After a pick the box holds the chosen file, whose folder is loaded.
        Dim sPath As String = If(File.Exists(MTxtRepANA.Text), Path.GetDirectoryName(MTxtRepANA.Text), MTxtRepANA.Text)
        Dim sFile As String
        Dim sSQL As String
        Dim sPedimento As String
        Dim sFechaEnt As String
        Dim intIndex As Integer
        Dim intDetalle As Integer

        Dim directorio As New IO.DirectoryInfo(sPath)
        Dim archivos() As FileInfo = directorio.GetFiles("*.xlsx")
        ' The bounds give 13 header fields (0 to 12) and 11 detail fields (0 to 10), so the sheets
        ' need at least that many columns or the Cells lookup throws.
        Dim arrHDR(12) As String
        Dim arrDet(10) As String

        Dim intArchivo As Integer = 0
        Try
            ' Preparar la estructura para detalle de pedimentos.
            sSQL = "select * from DATAMART..pedimentos_hdr where 1 = 2"
            ' The 1 = 2 filter returns no rows, only the column layout of pedimentos_hdr, which is
            ' shown as an empty grid before any file is read.
            TabularMetroGrid(MtrGrid3, sSQL, MetroPaint.GetStyleColor(Me.Style), Nothing, Nothing, Nothing)
            MtrGrid3.AutoResizeColumns()

            ' Revisar todos los archivos tipo XLSX del folder
            For Each archivo As FileInfo In archivos
                ' Each OnLoading(True) is paired with OnLoading(False) at the end of the loop body
                ' or in the Catch.
                OnLoading(True)
                ' Process each file
                ' Read XLS file into Grid for process
                sFile = archivo.FullName
                intArchivo = intArchivo + 1
                strSheetName = excel.GetSheetName(sFile, 1)

                sSQL = "select * from [" & strSheetName & "$]"
                ' "Yes" is passed along with the sheet query, and the loader then reads the first
                ' row of each sheet as column names rather than as data.
                MtrGrid3.DataSource = excel.GetXLSFile(sFile, "Yes", sSQL, 1).Tables(0)

                sPedimento = ""
                ' Process each DXP line
                If MtrGrid3.Rows.Count > 0 Then
                    For Each dxpFila As DataGridViewRow In MtrGrid3.Rows
                        For intIndex = 0 To arrHDR.Length - 1
                            arrHDR(intIndex) = Trim(dxpFila.Cells(intIndex).Value.ToString)
                        Next
                        sPedimento = arrHDR(0)

                        ' Revisar que el pedimento no este cargado
                        sSQL = "select count(*) from DATAMART..pedimentos_hdr where pedimento = '" & EscapeSQL(sPedimento) & "'"
                        ' The count check skips pedimentos that are already stored, so a file
                        ' loaded again adds no duplicate header rows.
                        intDetalle = CType(GetDataSQL(sSQL), Integer)
                        If intDetalle = 0 Then
                            ' Hay que formatear la fecha (viene en DD/MM/YYYY y debe ir a YYYY-MM-DD
                            sFechaEnt = Mid(arrHDR(2), 7, 4) & "-" & Mid(arrHDR(2), 4, 2) & "-" & Mid(arrHDR(2), 1, 2)

                            ' Revisar el tipo de cambio original y hacerle el segundo ROUND de forma dinámica.
                            sSQL = "insert DATAMART..pedimentos_hdr (" &
                                   "       pedimento, clave, fecha_entrada, aduana, tipo_cambio, tc_origen, dta, " &
                                   "       igi_enc, iva_enc, ieps_265_enc, ieps_30_enc, ieps_53_enc, ieps_cuota, fecha_reg, estatus, archivo) " &
                                   "values ('" & EscapeSQL(sPedimento) & "', '" & EscapeSQL(arrHDR(1)) & "', '" & EscapeSQL(sFechaEnt) & "', " &
                                   "        '" & EscapeSQL(arrHDR(3)) & "', " & SQLNumber(arrHDR(4)) & ", ROUND(" & SQLNumber(arrHDR(5)) & ", 5), " & SQLNumber(arrHDR(6)) & ", " & SQLNumber(arrHDR(7)) & ", " & SQLNumber(arrHDR(8)) & ", " & SQLNumber(arrHDR(9)) & ", " &
                                   "         " & SQLNumber(arrHDR(10)) & ", " & SQLNumber(arrHDR(11)) & ", " & SQLNumber(arrHDR(12)) & ", getdate(), '0', '" & EscapeSQL(archivo.Name) & "')"

                            ' tc_origen is rounded to 5 decimals by the server. The file name is
                            ' stored in archivo so the summary query below can find this file's
                            ' pedimentos.
                            ExecSQL(sSQL)
                        End If
                    Next

                    ' Procesar la hoja de detalle (siguiente en el documento
                    strSheetName = excel.GetSheetName(sFile, 2)
                    sSQL = "select * from [" & strSheetName & "$]"
                    MtrGrid3.DataSource = excel.GetXLSFile(sFile, "Yes", sSQL, 1).Tables(0)

                    ' Process each line.
                    If MtrGrid3.Rows.Count > 0 Then
                        For Each dxpFila As DataGridViewRow In MtrGrid3.Rows
                            For intIndex = 0 To arrDet.Length - 1
                                arrDet(intIndex) = Trim(dxpFila.Cells(intIndex).Value.ToString)
                            Next
                            ' Detail lines are deduplicated on the pair of pedimento and partida,
                            ' so a reload inserts only lines that are not yet stored.
                            sSQL = "select count(*) from DATAMART..pedimentos_det where pedimento = '" & EscapeSQL(arrDet(0)) & "' and partida = " & SQLNumber(arrDet(1))
                            intDetalle = CType(GetDataSQL(sSQL), Integer)
                            If intDetalle = 0 Then
                                sPedimento = arrDet(0)
                                ' The first two characters of the marbetes text pick the series,
                                ' and only that series goes on to the range insert.
                                Dim sSerieMarb = Strings.Left(arrDet(10), 2)
                                sSQL = "insert DATAMART..pedimentos_det (" &
                                       "       pedimento, partida, descripcion, iva, pcnt_iva, " &
                                       "       igi_ige, pcnt_igi_ige, ieps, pcnt_ieps, ieps_cuota, marbetes) " &
                                       "values ('" & EscapeSQL(sPedimento) & "', " & SQLNumber(arrDet(1)) & ", '" & EscapeSQL(arrDet(2)) & "', " & SQLNumber(arrDet(3)) & ", " & SQLNumber(arrDet(4)) & ", " &
                                       "         " & SQLNumber(arrDet(5)) & ", " & SQLNumber(arrDet(6)) & ", " & SQLNumber(arrDet(7)) & ", " & SQLNumber(arrDet(8)) & ", " & SQLNumber(arrDet(9)) & ", '" & EscapeSQL(arrDet(10)) & "')"

                                ExecSQL(sSQL)

                                ' Solo aplica para Serie "Ii" y hay que formatear el campo MARBETES
                                If sSerieMarb = "Ii" Then
                                    ' Item = I50638085/50638094 |
                                    ' a --> rango_ini = 50638085 | rango_fin = 50638094
                                    sSQL = "insert pedimentos_marb (pedimento_G1, serie, rango_ini, rango_fin, fecha_carga) " &
                                           "select '" & EscapeSQL(sPedimento) & "' as pedimento, '" & EscapeSQL(sSerieMarb) & "' as serie, " &
                                           "       substring(Item, 1, charindex('|', Item) - 1) as rango_ini, replace(substring(Item, charindex('|', Item) + 1, 15), '|', '') as rango_fin, getdate() " &
                                           "  from ( " &
                                           "        select replace(substring(trim(Item), 2, 30), '/', '|') as Item " &
                                           "          from dbo.fnSplitString('" & EscapeSQL(arrDet(10)) & "', 'I')" &
                                           "          where LEN(trim(Item)) > 0 " &
                                           "        ) t "
                                    ' For each piece, the SQL drops the first character, turns '/'
                                    ' into '|', takes the text before the first '|' as rango_ini
                                    ' and the text after it, with any further '|' removed, as
                                    ' rango_fin, up to 15 characters. pedimentos_marb has no
                                    ' database prefix, so it resolves in the default connection's
                                    ' database.
                                    ExecSQL(sSQL)
                                End If
                            End If
                        Next
                    End If

                    ' Mover el archivo procesado al folder "Procesado"
                    sFile = archivo.DirectoryName & "\" & "Procesado\" & archivo.Name
                    ' File.Move throws when the destination exists, so an older processed copy is
                    ' deleted first. The Procesado subfolder must already exist.
                    If File.Exists(sFile) Then File.Delete(sFile)
                    File.Move(archivo.FullName, sFile)

                    ' Despliega información del archivo cargado
                    sSQL = "select h.pedimento, h.clave, h.fecha_entrada, h.aduana, count(*) as partidas, h.fecha_reg " &
                           "  from pedimentos_hdr h " &
                           "  inner join pedimentos_det d ON d.pedimento = h.pedimento " &
                           " where h.archivo = '" & EscapeSQL(archivo.Name) & "' " &
                           " group by h.pedimento, h.clave, h.fecha_entrada, h.aduana, h.fecha_reg"
                    ' The inner join lists only pedimentos from this file that have detail lines,
                    ' and count(*) gives each one's number of lines.
                    TabularMetroGrid(MtrGrid3, sSQL, MetroPaint.GetStyleColor(Me.Style), Nothing, Nothing, Nothing)
                    MtrGrid3.AutoResizeColumns()

                    ' The e-mail is sent once per file, with 1 as the count.
                    SMTPEmailSend("PEDIMENTOS", 1, Nothing, Nothing)
                End If
                OnLoading(False)
            Next

            If intArchivo = 0 Then
                SMTPEmailSend("PEDIMENTOS", 0, Nothing, Nothing)
            End If

        Catch ex As Exception
            ' Clears the loading indicator and shows the error instead of rethrowing, because this
            ' method is also called directly from a button click.
            OnLoading(False)
            MessageBox.Show(ex.Message, "Reportes ANA:")
        End Try

    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value stays inside its SQL string literal: a'b becomes
    ''' a''b.
    ''' </summary>
    Private Function EscapeSQL(ByVal strValue As String) As String
        Return Replace(strValue, "'", "''")
    End Function

    ''' <summary>
    ''' Checks the text as an invariant-culture number and returns it unchanged for use as an
    ''' unquoted SQL literal. NumberStyles.Float allows a sign, a point and an exponent but no
    ''' thousands separator, so "17.25" passes while "1,234.5" throws FormatException, which stops
    ''' Reportes_ANA.
    ''' </summary>
    Private Function SQLNumber(ByVal strValue As String) As String
        Dim decValue As Decimal
        If Not Decimal.TryParse(strValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, decValue) Then
            Throw New FormatException("Valor numérico no válido: " & strValue)
        End If
        Return strValue
    End Function

    Private Sub MTxtRepANA_ButtonClick(sender As Object, e As EventArgs) Handles MTxtRepANA.ButtonClick
        SelectFile(MTxtRepANA, "Seleccionar Archivo de Carga ANA")
    End Sub

    ''' <summary>
    ''' Shows an open-file dialog filtered to .xlsx files and writes the chosen path into the text
    ''' box; cancelling leaves the text unchanged.
    ''' </summary>
    Public Sub SelectFile(ByRef mtrTextObj As MetroTextBox, ByVal strTitle As String)

        Dim DlgArchivo As OpenFileDialog = New OpenFileDialog()

        DlgArchivo.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
        DlgArchivo.Title = strTitle
        DlgArchivo.Filter = "Excel files (*.xlsx)|*.xlsx|All files (*.*)|*.*"
        If DlgArchivo.ShowDialog() = DialogResult.OK Then
            mtrTextObj.Text = DlgArchivo.FileName
        End If

    End Sub

    Private Sub MBtnDesglPagos_Click(sender As Object, e As EventArgs) Handles MBtnDesglPagos.Click
        ' A manual run passes the current time in HH:mm as the run time.
        Desglose_PagosWM(Format(Now, "HH:mm"))
    End Sub

    ''' <summary>
    ''' Processes each .INF file in the folder formed by joining OcPathCombo and
    ''' PaymentBreakdownBox, stamping all of them with one server timestamp. Each processed file is
    ''' moved into a monthly Respaldo subfolder, renamed with the date and time and given a .txt
    ''' extension. Finally it shows the totals for that timestamp and sends a notification with the
    ''' number of rows counted.
    ''' </summary>
    Public Sub Desglose_PagosWM(ByVal strTime As String)
        Dim sPath As String = OcPathCombo.Text & PaymentBreakdownBox.Text
        Dim sFile As String
        ' The two texts are joined with no separator, so one of them must supply the backslash.
        ' GetFiles runs before the Try, so a missing folder throws to the caller instead of
        ' reaching the message box.
        Dim directorio As New IO.DirectoryInfo(sPath)
        Dim archivos() As FileInfo = directorio.GetFiles("*.INF")

        Try
            OnLoading(True)
            Dim aviso As FileInfo
            ' The server's clock gives a yyyy-mm-dd hh:mm string. The same string goes to every
            ' ProcessINFPagos call and later filters wm_aviso_pago, which ties the summary to this
            ' run.
            Dim sSQL As String = "select replace(convert(char(10), getdate(), 111), '/', '-') + ' ' + convert(char(5), getdate(), 108) as fechaReg"
            Dim sFechaReg As String = GetDataSQL(sSQL)
            Dim intRows As Integer = 0

            For Each aviso In archivos
                intRows += ProcessINFPagos(aviso, tgtDatabase, sFechaReg)

                ' CreateDirectory also creates Respaldo when it is missing, giving one backup
                ' folder per month.
                Dim Folder As String = aviso.DirectoryName & "\Respaldo\" & DateTime.Now.ToString("yyyyMM")
                If Not IO.Directory.Exists(Folder) Then
                    IO.Directory.CreateDirectory(Folder)
                End If

                sFile = DateTime.Now.ToString("yyyyMMdd") & "_" & DateTime.Now.ToString("HHmm") & "_" & aviso.Name
                ' Replace is case-sensitive by default, so a lowercase .inf extension is kept. A
                ' destination that already exists, such as a same-named file moved in the same
                ' minute, makes File.Move throw.
                System.IO.File.Move(aviso.FullName, Folder & "\" & Replace(sFile, ".INF", ".txt"))
            Next

            ' Desglose de Pago Terminado
            sSQL = "select fechaReg, num_comprob, fecha, count(*) as num_docs, FORMAT(SUM(importe), '#,###') as importe  " &
                   " from wm_aviso_pago " &
                   " where fechaReg = '" & sFechaReg & "' " &
                   "group by fechaReg, num_comprob, fecha"

            ' Unlike the other jobs, the summary passes tgtDatabase so it runs against that
            ' database.
            TabularMetroGrid(MtrGrid3, sSQL, MetroPaint.GetStyleColor(Me.Style), tgtDatabase, Nothing, Nothing)
            MtrGrid3.AutoResizeColumns()

            ' The returned task is kept but not awaited, so the loading indicator is cleared
            ' without waiting for the notification to finish.
            Dim tskDesglose As Task(Of Boolean) = SMTPEmailSend("DESGLOSE", intRows, Nothing, Nothing)

            OnLoading(False)

        Catch ex As Exception
            OnLoading(False)
            MessageBox.Show(ex.Message, "Desglose de Pagos WM:")
        End Try


    End Sub

End Class
