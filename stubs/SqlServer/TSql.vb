' Part of the SQL Server stand-in: the plain rewrite of the T-SQL forms MonitorOC's statements use
' into PostgreSQL. String literals are set aside first, so nothing inside them is touched.
Imports System.Text
Imports System.Text.RegularExpressions

Public Module TSql

    Private Const Mark As Char = ChrW(1)
    Private Const Literal As String = "'(?:[^']|'')*'"
    Private ReadOnly Styles As New Dictionary(Of String, String) From {
        {"106", "DD Mon YYYY"}, {"108", "HH24:MI:SS"}, {"111", "YYYY/MM/DD"}, {"112", "YYYYMMDD"}}

    Public Function Rewrite(sql As String) As String
        Dim literals As New List(Of String)
        Dim s As String = Regex.Replace(sql, Literal, Function(m)
                                                                  literals.Add(m.Value)
                                                                  Return Mark & (literals.Count - 1) & Mark
                                                              End Function)
        s = s.Trim().TrimEnd(";"c)
        ' [name] is a quoted name, case-insensitive as in SQL Server.
        s = Regex.Replace(s, "\[([^\]]+)\]", Function(m) """" & m.Groups(1).Value.ToLowerInvariant() & """")
        ' DB.dbo.table and DB..table: each database is a schema.
        s = Regex.Replace(s, "(\w+|""\w+"")\s*\.\s*(?:dbo|""dbo"")\s*\.\s*", "$1.", RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "(\w+|""\w+"")\.\.", "$1.")
        ' insert and delete without INTO and FROM.
        s = Regex.Replace(s, "^insert\s+(?!into\b)", "insert into ", RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "^delete\s+(?!from\b)", "delete from ", RegexOptions.IgnoreCase)
        ' exec proc args, and a batch that is only a procedure's name.
        Dim mExec As Match = Regex.Match(s, "^exec(?:ute)?\s+([\w.""]+)\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If mExec.Success Then
            s = "select * from " & mExec.Groups(1).Value & "(" & mExec.Groups(2).Value & ")"
        ElseIf Regex.IsMatch(s, "^[\w.""]+$") Then
            s = "select * from " & s & "()"
        End If
        ' The unit of dateadd and datediff is passed as text.
        s = Regex.Replace(s, "\b(dateadd|datediff)\s*\(\s*(\w+)\s*,", "$1('$2',", RegexOptions.IgnoreCase)
        s = RewriteConvert(s)
        s = RewriteTop(s)
        Return Regex.Replace(s, Mark & "(\d+)" & Mark, Function(m) literals(CInt(m.Groups(1).Value)))
    End Function

    ' convert(type, expr) is a cast; with a style the date is formatted first.
    Private Function RewriteConvert(s As String) As String
        Do
            Dim m As Match = Regex.Match(s, "\bconvert\s*\(", RegexOptions.IgnoreCase)
            If Not m.Success Then Return s
            Dim args As New List(Of String)
            Dim depth As Integer = 0, start As Integer = m.Index + m.Length, i As Integer = start
            Do
                Dim c As Char = s(i)
                If c = "("c Then
                    depth += 1
                ElseIf c = ")"c AndAlso depth = 0 Then
                    args.Add(s.Substring(start, i - start)) : Exit Do
                ElseIf c = ")"c Then
                    depth -= 1
                ElseIf c = ","c AndAlso depth = 0 Then
                    args.Add(s.Substring(start, i - start)) : start = i + 1
                End If
                i += 1
            Loop
            Dim expr As String = RewriteConvert(args(1))
            If args.Count > 2 Then expr = "to_char(" & expr & ", '" & Styles(args(2).Trim()) & "')"
            s = s.Substring(0, m.Index) & "cast(" & expr & " as " & args(0).Trim() & ")" & s.Substring(i + 1)
        Loop
    End Function

    ' TOP n becomes LIMIT n at the end of its own select.
    Private Function RewriteTop(s As String) As String
        Do
            Dim m As Match = Regex.Match(s, "\btop\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If Not m.Success Then Return s
            Dim depth As Integer = 0, i As Integer = m.Index
            While i < s.Length
                If s(i) = "("c Then depth += 1
                If s(i) = ")"c Then
                    If depth = 0 Then Exit While
                    depth -= 1
                End If
                i += 1
            End While
            s = s.Substring(0, m.Index) & s.Substring(m.Index + m.Length, i - m.Index - m.Length) & " limit " & m.Groups(1).Value & s.Substring(i)
        Loop
    End Function

    ' The names as the statement spells them, aliases first, so result columns keep their case
    ' (CLAVE, fechaReg).
    Public Function Identifiers(sql As String) As Dictionary(Of String, String)
        Dim names As New Dictionary(Of String, String)
        Dim code As String = Regex.Replace(sql, Literal, "")
        For Each m As Match In Regex.Matches(code, "\bas\s+([A-Za-z_]\w*)", RegexOptions.IgnoreCase)
            names(m.Groups(1).Value.ToLowerInvariant()) = m.Groups(1).Value
        Next
        For Each m As Match In Regex.Matches(code, "[A-Za-z_]\w*")
            If Not names.ContainsKey(m.Value.ToLowerInvariant()) Then names.Add(m.Value.ToLowerInvariant(), m.Value)
        Next
        Return names
    End Function

End Module
