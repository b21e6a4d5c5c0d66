' Loads an "&"-separated payment-notice file into a grid whose columns come from an empty query on
' the wm_aviso_pago table. It then writes to that table one multi-row insert per voucher number,
' skipping voucher numbers that the table already holds. ProcessINFPagos drives the loading
' indicator and the progress bar through both phases. The remaining members list folder trees
' recursively, switch between two button groups according to the selected server, and keep the
' selected database in tgtDatabase.
Imports System.IO
Imports MetroFramework
Imports MetroFramework.Drawing
Imports MetroFramework.Controls

Partial Public Class MonitorOC
  Inherits MetroFramework.Forms.MetroForm

  'Requerido por el Diseñador de Windows Forms

  'Form invalida a Dispose para limpiar la lista de componentes.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      ' Components are released only on an explicit dispose, while the base class is always called
      ' through Finally.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

#Region "WelmevoFTP"
  ''' <summary>
  ''' Returns 0 when the last insert it ran returned 0 or when it ran no insert, and 1 otherwise;
  ''' exceptions are rethrown unchanged.
  ''' </summary>
  Public Function ProcessINFPagos(infFile As System.IO.FileInfo, strDatabase As String, strfchReg As String) As Integer


    Dim strFile, strCmd, strCmdIns, strItem, strVal, strLb, strStrU As String, intResult, intCount, intStart, intLb, intLu, intItem As Integer
    Dim strSep As String = "&"
    Dim arrCheques() As String = {}
    Dim objReader As StreamReader = Nothing

    Try
      OnLoading(True)
      ' WHERE 1 = 2 returns no rows, so the grid gets the table's column order without data, and
      ' file fields are then placed by position.
      strCmd = "SELECT [num_comprob]" & _
      "      ,[fecha]" & _
      "      ,[forma_pago]" & _
      "      ,[num_prov]" & _
      "      ,[ean_gener]" & _
      "      ,[moneda]" & _
      "      ,[raz_doc_gen]" & _
      "      ,[raz_soc_prov]" & _
      "      ,[tipo_docto]" & _
      "      ,[num_docto]" & _
      "      ,[importe]" & _
      "      ,[ajuste]" & _
      "      ,[descuento]" & _
      "      ,[fecha_doc]" & _
      "      ,[ean_tienda]" & _
      "      ,[clave]" & _
      "      ,[folio]" & _
      "      ,[orden_comp]" & _
      "  FROM [" & Replace(strDatabase, "]", "]]") & "].[dbo].[wm_aviso_pago] WHERE 1 = 2"


      TabularMetroGrid(MtrGrid3, strCmd, MetroPaint.GetStyleColor(Me.Style), strDatabase, Nothing, Nothing)
      MtrGrid3.AutoResizeColumns()
      Dim MitbDat As DataTable = MtrGrid3.DataSource
      MitbDat.Rows.Clear()

      strFile = infFile.FullName
      ' The whole file is read once just to count lines for the progress bar, and the reading loop
      ' below then opens it again.
      intLu = File.ReadAllLines(strFile).Length

      Dim objFile As New FileStream(strFile, FileMode.Open, FileAccess.Read)
      objReader = New StreamReader(objFile)

      strLb = objReader.ReadLine

      intLb = 1
      strStrU = ""
      While IsNothing(strLb) = False
        ' Lines of 10 characters or fewer add no row but still advance the progress count.
        If strLb.Length > 10 Then
          Dim nwRow As DataRow = MitbDat.NewRow
          intCount = 0
          strItem = strLb
          intStart = InStr(strItem, strSep)
          While intStart > 0
            strVal = Mid(strItem, 1, intStart - 1)
            ' The first field is the voucher number. It is queued unless the same number is already
            ' among the queued ones, joined with "|".
            If intCount = 0 Then
              ' The "|" on both sides stops partial matches: with "100|200|" queued, "|10|" is not
              ' found in "|100|200|", so 10 is queued too.
              If InStr("|" & strStrU, "|" & strVal & "|") < 1 Then
                strStrU = strStrU & strVal & "|"
                Array.Resize(arrCheques, arrCheques.Length + 1)
                arrCheques(arrCheques.Length - 1) = strVal
              End If
            End If
            nwRow(intCount) = strVal
            strItem = Mid(strItem, intStart + 1)
            intCount += 1
            intStart = InStr(strItem, strSep)
          End While
          ' The text after the last "&" fills the final column; for example "A&B&C" fills columns
          ' 0, 1 and 2.
          nwRow(intCount) = strItem
          MitbDat.Rows.Add(nwRow)
        End If
        ' With 4 lines, the second line sets the bar to 2 / 4 * 100 = 50.
        MtrProgBar.Value = intLb / intLu * 100
        intLb += 1
        strLb = objReader.ReadLine
      End While
      objReader.Close()
      objReader.Dispose()
      MtrGrid3.AutoResizeColumns()
      MtrProgBar.Value = 0

      strCmdIns = "insert wm_aviso_pago" & _
      " (       num_comprob, fecha, forma_pago, num_prov, ean_gener, moneda, raz_doc_gen, raz_soc_prov,  " & _
      "      tipo_docto, num_docto, importe, ajuste, descuento, fecha_doc, ean_tienda, clave, folio, orden_comp, fechaReg" & _
      ") values "

      For intItem = 0 To arrCheques.Length - 1
        strStrU = arrCheques(intItem)
        '  Si ya existia el comprobante, no se inserta
        strCmd = "select count(*) from wm_aviso_pago where [num_comprob] = '" & Replace(strStrU, "'", "''") & "'"
        ' The count is taken per distinct voucher, so a voucher already in the table is skipped
        ' whole, never merged.
        intStart = GetDataSQL(strCmd, strDatabase)

        If intStart = 0 Then

          intLu = MitbDat.Rows.Count - 1
          strLb = ""
          For intLb = 0 To intLu
            strItem = ""
            For intCount = 0 To MitbDat.Columns.Count - 1
              strVal = MitbDat.Rows(intLb)(intCount).ToString
              ' Only rows of the current voucher add values; other rows leave strItem empty and
              ' are dropped below.
              If MitbDat.Rows(intLb)(0).ToString = strStrU Then
                Select Case intCount
                  ' Columns 10 to 12 (importe, ajuste, descuento) go unquoted when numeric; every
                  ' other value is quoted with single quotes doubled.
                  Case 10 To 12
                    If IsNumeric(strVal) Then
                      strItem = strItem & strVal & ", "
                    Else
                      strItem = strItem & "'" & Replace(strVal, "'", "''") & "', "
                    End If
                  Case Else
                    strItem = strItem & "'" & Replace(strVal, "'", "''") & "', "
                End Select
              End If
            Next

            If Len(strItem) > 0 Then
              ' Cutting the last two characters removes the trailing ", " before fechaReg is added
              ' as the last value.
              strLb = strLb & "(" & Mid(strItem, 1, Len(strItem) - 2) & ", '" & Replace(strfchReg, "'", "''") & "'), "
            End If
            ' With a single row intLu is 0, so this check avoids dividing by zero.
            If intLu > 0 Then
              MtrProgBar.Value = intLb / intLu * 100
            End If
          Next intLb

          ' The trailing ", " of the last row group is removed to close the VALUES list.
          strCmd = strCmdIns & Mid(strLb, 1, Len(strLb) - 2)
          intResult = ExecSQL(strCmd, strDatabase)
        End If
      Next

      MtrProgBar.Value = 0
      OnLoading(False)

      ProcessINFPagos = If(intResult = 0, 0, 1)  '  Se regresa OK
    Catch aEx As Exception
      Throw
    Finally
      If objReader IsNot Nothing Then objReader.Dispose()
    End Try


  End Function

  ''' <summary>
  ''' Builds a depth-first list in which each folder is followed by all of its subfolders before its
  ''' next sibling.
  ''' </summary>
  Private Function getAllFolders(directory As String) As String()
    Dim arrFolders As String() = {}
    Dim dirInfo As DirectoryInfo = New DirectoryInfo(directory)

    ' Get all subdirectories of the current one.
    Dim dirs As DirectoryInfo() = dirInfo.GetDirectories()
    For Each dir As DirectoryInfo In dirs
      Array.Resize(arrFolders, arrFolders.Length + 1)
      arrFolders(arrFolders.Length - 1) = dir.FullName

      ' Check it's subdirectories.
      Dim arrSubdir As String() = getAllFolders(dir.FullName)
      For Each subDir As String In arrSubdir
        Array.Resize(arrFolders, arrFolders.Length + 1)
        arrFolders(arrFolders.Length - 1) = subDir
      Next
    Next

    Beep()
    Return arrFolders

  End Function

  Private Sub MCBxDataServer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MCBxDataServer.SelectedIndexChanged

    ' The choice rests only on the last three characters of the selected value.
    Dim blnC As Boolean = Strings.Right(sender.SelectedItem.Value.ToString, 3) = "202"

    MBtnOC.Enabled = Not blnC
    MBtnDesglPagos.Enabled = Not blnC

    MBtnResgProv.Enabled = blnC
    MBtnInfResgFTP.Enabled = blnC
    MBtnEComm.Enabled = blnC
    MBtnVentasMOD.Enabled = blnC
    MBtnVentasLGS.Enabled = blnC
    MBtnVentasAGE.Enabled = blnC
    MBtnFactProvPag.Enabled = blnC
    MBtnANA.Enabled = blnC

  End Sub


  Private Sub MCBxDatabase_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MCBxDatabase.SelectedIndexChanged
    tgtDatabase = sender.SelectedItem.Value.ToString
  End Sub


#End Region


End Class
