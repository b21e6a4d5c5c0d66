Imports System.Text.RegularExpressions
Imports MiniExcelLibs

''' <summary>
''' Reads the customs spreadsheets (.xlsx) for Reportes_ANA.
''' </summary>
Public Class ExcelUtils

    ''' <summary>
    ''' The name of the intSheet-th sheet, counting from 1.
    ''' </summary>
    Public Function GetSheetName(strFile As String, intSheet As Integer) As String
        Return MiniExcel.GetSheetNames(strFile)(intSheet - 1)
    End Function

    ''' <summary>
    ''' A DataSet whose first table holds the rows of the sheet named in "select * from [sheet$]";
    ''' with strHeader "Yes" the first row gives the column names.
    ''' </summary>
    Public Function GetXLSFile(strFile As String, strHeader As String, strSQL As String, intIMEX As Integer) As DataSet
        Dim strSheet As String = Regex.Match(strSQL, "\[(.*)\$\]").Groups(1).Value
        Dim dsExcel As New DataSet
        dsExcel.Tables.Add(MiniExcel.QueryAsDataTable(strFile, strHeader = "Yes", strSheet))
        Return dsExcel
    End Function

End Class
