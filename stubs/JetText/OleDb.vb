' Stand-in for the Jet OLE DB text driver (Microsoft.Jet.OLEDB.4.0, Extended Properties=Text), a
' Windows DLL that Mono's System.Data.OleDb can't reach. Compiled into MonitorOC when it is not built
' on Windows, so these types stand before Mono's. It reads the CSV files of the folder named by
' Data Source: [name#ext] is the file name.ext, its columns are F1..Fn, and it answers the two forms
' the program sends: "Select COUNT(*) ... FROM [t]" and "Select F1, F2 ... FROM [t] [ORDER BY n]".
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Public ReadOnly Property Folder As String

        Public Sub New(connectionString As String)
            Folder = Regex.Match(connectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
        End Sub

        Public Sub Open()
            If Not Directory.Exists(Folder) Then Throw New OleDbStandInException("'" & Folder & "' is not a valid path.")
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Public ReadOnly Property CommandText As String
        Public ReadOnly Property Connection As OleDbConnection

        Public Sub New(commandText As String, connection As OleDbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly command As OleDbCommand

        Public Sub New(selectCommand As OleDbCommand)
            command = selectCommand
        End Sub

        ' Fills the table with the statement's result; returns the rows added.
        Public Function Fill(dataTable As DataTable) As Integer
            Dim m As Match = Regex.Match(command.CommandText, "^\s*select\s+(.+?)\s+from\s+\[([^\]]+)\](?:\s+order\s+by\s+(\d+))?\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New OleDbStandInException("Syntax error in query: " & command.CommandText)
            Dim sFile As String = Path.Combine(command.Connection.Folder, m.Groups(2).Value.Replace("#", "."))
            If Not File.Exists(sFile) Then Throw New OleDbStandInException("Could not find file '" & sFile & "'.")
            Dim rows As List(Of String()) = File.ReadAllLines(sFile).Where(Function(l) l.Trim().Length > 0).Select(AddressOf SplitCsv).ToList()

            Dim selectList As String = m.Groups(1).Value
            Dim mCount As Match = Regex.Match(selectList, "^count\(\*\)(?:\s+as\s+(\w+))?$", RegexOptions.IgnoreCase)
            If mCount.Success Then
                dataTable.Columns.Add(If(mCount.Groups(1).Success, mCount.Groups(1).Value, "Expr1000"), GetType(Integer))
                dataTable.Rows.Add(rows.Count)
                Return 1
            End If

            Dim cols As Integer() = selectList.Split(","c).Select(Function(c) CInt(Regex.Match(c.Trim(), "^F(\d+)$", RegexOptions.IgnoreCase).Groups(1).Value) - 1).ToArray()
            For Each c In cols
                dataTable.Columns.Add("F" & (c + 1), GetType(String))
            Next
            If m.Groups(3).Success Then
                ' ORDER BY n sorts on the n-th selected column, as numbers when all of them are.
                Dim k As Integer = cols(CInt(m.Groups(3).Value) - 1)
                Dim d As Decimal
                Dim cell = Function(r As String()) If(k < r.Length, r(k), "")
                If rows.All(Function(r) Decimal.TryParse(cell(r), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)) Then
                    rows = rows.OrderBy(Function(r) Decimal.Parse(cell(r), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)).ToList()
                Else
                    rows = rows.OrderBy(cell, StringComparer.OrdinalIgnoreCase).ToList()
                End If
            End If
            For Each r In rows
                dataTable.Rows.Add(cols.Select(Function(c) If(c < r.Length, CObj(r(c)), DBNull.Value)).ToArray())
            Next
            Return rows.Count
        End Function

        ' One CSV line: comma-separated fields, a field in double quotes may hold commas.
        Private Shared Function SplitCsv(line As String) As String()
            Return Regex.Matches(line & ",", "\s*(""(?:[^""]|"""")*""|[^,]*),").Cast(Of Match)().Select(
                Function(f)
                    Dim v As String = f.Groups(1).Value.Trim()
                    If v.StartsWith("""") AndAlso v.EndsWith("""") AndAlso v.Length > 1 Then v = v.Substring(1, v.Length - 2).Replace("""""", """")
                    Return v
                End Function).ToArray()
        End Function
    End Class

    Public Class OleDbStandInException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
