' Stand-in for SQL Server: listens on 127.0.0.1 (port 1433, or the first argument) and speaks
' enough TDS 7.x for SqlClient. Each SQL batch is rewritten from T-SQL (TSql.vb) and run on
' PostgreSQL, where each database is a schema; the results go back as TDS tokens.
' The PostgreSQL connection comes from the setting MONITOROC_PG.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Threading
Imports Npgsql

Module Program

    Private PgConnString As String

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        PgConnString = If(Environment.GetEnvironmentVariable("MONITOROC_PG"), "Host=127.0.0.1;Port=5433;Username=postgres;Database=monitoroc")
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim tds As New TdsConnection(client.GetStream())
            Try
                tds.Run()
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is EndOfStreamException
            Catch ex As Exception
                Console.WriteLine("connection error: " & ex.ToString())
            Finally
                tds.Dispose()
            End Try
        End Using
    End Sub

    Public Function OpenPg() As NpgsqlConnection
        Dim cn As New NpgsqlConnection(PgConnString)
        cn.Open()
        Return cn
    End Function

End Module

''' <summary>One client connection: reads TDS messages and answers them.</summary>
Public Class TdsConnection
    Implements IDisposable

    Private ReadOnly stream As Stream
    Private packetSize As Integer = 4096
    Private pg As Npgsql.NpgsqlConnection

    Public Sub New(s As Stream)
        stream = s
    End Sub

    Public Sub Run()
        Do
            Dim msgType As Byte
            Dim payload As Byte() = ReadMessage(msgType)
            If payload Is Nothing Then Return
            Select Case msgType
                Case &H12 : SendPreLogin()
                Case &H10 : Login(payload)
                Case &H1 : Batch(payload)
                ' An attention gets a DONE with the attention flag, but a running query is not
                ' cancelled, because messages are read only between batches; SQL Server would
                ' cancel it.
                Case &H6 : Send(New TokenWriter().Done(&H20, 0, 0).ToArray())
                ' Other message types, RPC requests among them, get an error token and a DONE with
                ' the error bit, whereas SQL Server executes RPC calls such as parameterised
                ' commands.
                Case Else
                    Send(New TokenWriter().ErrorToken("Unsupported TDS message " & msgType).Done(&H2, 0, 0).ToArray())
            End Select
        Loop
    End Sub

    ' A message is one or more packets; the last has status bit 1 (end of message).
    Private Function ReadMessage(ByRef msgType As Byte) As Byte()
        Dim ms As New MemoryStream()
        Do
            Dim hdr(7) As Byte
            If Not ReadExact(hdr, 8) Then Return Nothing
            msgType = hdr(0)
            Dim len As Integer = hdr(2) * 256 + hdr(3)
            Dim body(len - 9) As Byte
            If len > 8 AndAlso Not ReadExact(body, len - 8) Then Return Nothing
            ms.Write(body, 0, len - 8)
            If (hdr(1) And 1) = 1 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadExact(buf As Byte(), count As Integer) As Boolean
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = stream.Read(buf, got, count - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends a tabular result (type 4) split into packets of the agreed size.
    Private Sub Send(data As Byte())
        Dim max As Integer = packetSize - 8
        Dim pos As Integer = 0
        Dim id As Byte = 1
        Do
            Dim n As Integer = Math.Min(max, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = 4 : pkt(1) = If(last, 1, 0)
            pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And 255)
            pkt(6) = id : id = CByte((id + 1) Mod 256)
            Array.Copy(data, pos, pkt, 8, n)
            stream.Write(pkt, 0, pkt.Length)
            pos += n
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub

    ' PRELOGIN answer: version, encryption not supported, no instance, no MARS.
    Private Sub SendPreLogin()
        Dim opts As New List(Of (Byte, Byte()))
        opts.Add((0, New Byte() {15, 0, 7, 208, 0, 0}))
        ' Encryption is answered as not supported, so a client that requires it cannot connect;
        ' SQL Server can negotiate TLS here.
        opts.Add((1, New Byte() {2}))
        opts.Add((2, New Byte() {0}))
        opts.Add((4, New Byte() {0}))
        Dim ms As New MemoryStream()
        Dim offset As Integer = opts.Count * 5 + 1
        For Each o In opts
            ms.WriteByte(o.Item1)
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And 255))
            ms.WriteByte(0) : ms.WriteByte(CByte(o.Item2.Length))
            offset += o.Item2.Length
        Next
        ms.WriteByte(&HFF)
        For Each o In opts
            ms.Write(o.Item2, 0, o.Item2.Length)
        Next
        Send(ms.ToArray())
    End Sub

    ''' <summary>
    ''' The user name and password in the login record are never read, so any credentials are
    ''' accepted, unlike SQL Server, which checks them before sending LOGINACK.
    ''' </summary>
    Private Sub Login(p As Byte())
        Dim requested As Integer = BitConverter.ToInt32(p, 8)
        If requested >= 512 AndAlso requested <= 32767 Then packetSize = requested
        Dim ib As Integer = BitConverter.ToUInt16(p, 68)
        Dim cch As Integer = BitConverter.ToUInt16(p, 70)
        Dim database As String = If(cch > 0, Encoding.Unicode.GetString(p, ib, cch * 2), "master")
        Dim w As New TokenWriter()
        Try
            pg = OpenPg()
            Using cmd As New NpgsqlCommand("select count(*) from information_schema.schemata where schema_name = @s", pg)
                cmd.Parameters.AddWithValue("s", database.ToLowerInvariant())
                If CLng(cmd.ExecuteScalar()) = 0 Then Throw New Exception("Cannot open database """ & database & """ requested by the login. The login failed.")
            End Using
            Using cmd As New NpgsqlCommand("select set_config('search_path', @p, false)", pg)
                cmd.Parameters.AddWithValue("p", """" & database.ToLowerInvariant() & """, dbo, public")
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Send(w.ErrorToken(ex.Message, 4060).Done(&H2, 0, 0).ToArray())
            Return
        End Try
        w.EnvChangeString(1, database, "master")
        w.EnvChangeCollation()
        w.EnvChangeString(4, packetSize.ToString(), "4096")
        w.LoginAck()
        Send(w.Done(0, 0, 0).ToArray())
    End Sub

    Private Sub Batch(p As Byte())
        Dim headers As Integer = BitConverter.ToInt32(p, 0)
        If headers < 4 OrElse headers > p.Length Then headers = 0
        Dim sql As String = Encoding.Unicode.GetString(p, headers, p.Length - headers)
        Dim w As New TokenWriter()
        Try
            Dim pgSql As String = TSql.Rewrite(sql)
            Using cmd As New NpgsqlCommand(pgSql, pg)
                cmd.CommandTimeout = 0
                ' Only the first result of the rewritten batch is read and sent, closed by one
                ' DONE, whereas SQL Server sends every result set of a multi-statement batch.
                Using rd As NpgsqlDataReader = cmd.ExecuteReader()
                    If rd.FieldCount > 0 AndAlso Not (rd.FieldCount = 1 AndAlso rd.GetDataTypeName(0) = "void") Then
                        Dim rows As Integer = w.ResultSet(rd, TSql.Identifiers(sql))
                        w.Done(&H10, &HC1, rows)
                    ElseIf rd.FieldCount > 0 Then
                        While rd.Read() : End While
                        w.Done(0, &HE0, 0)
                    Else
                        rd.Close()
                        w.Done(&H10, &HC3, Math.Max(rd.RecordsAffected, 0))
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' PostgreSQL's own text, without its SQLSTATE prefix.
            w = New TokenWriter()
            w.ErrorToken(If(TryCast(ex, PostgresException)?.MessageText, ex.Message)).Done(&H2, 0, 0)
        End Try
        Send(w.ToArray())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If pg IsNot Nothing Then pg.Dispose()
    End Sub

End Class

''' <summary>Builds the tokens of a TDS tabular result.</summary>
Public Class TokenWriter

    Private ReadOnly ms As New MemoryStream()
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    Private Sub U8(v As Integer)
        ms.WriteByte(CByte(v And 255))
    End Sub
    Private Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Private Sub Bytes(b As Byte())
        ms.Write(b, 0, b.Length)
    End Sub
    Private Sub BVarChar(s As String)
        U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Private Sub UsVarChar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ' A token with a two-byte length: the body is built first, then written after its length.
    Private Sub WithLength(token As Byte, body As Action(Of TokenWriter))
        Dim inner As New TokenWriter()
        body(inner)
        Dim b As Byte() = inner.ToArray()
        U8(token) : U16(b.Length) : Bytes(b)
    End Sub

    Public Sub EnvChangeString(kind As Integer, newValue As String, oldValue As String)
        WithLength(&HE3, Sub(t)
                             t.U8(kind) : t.BVarChar(newValue) : t.BVarChar(oldValue)
                         End Sub)
    End Sub

    Public Sub EnvChangeCollation()
        WithLength(&HE3, Sub(t)
                             t.U8(7) : t.U8(5) : t.Bytes(Collation) : t.U8(0)
                         End Sub)
    End Sub

    Public Sub LoginAck()
        WithLength(&HAD, Sub(t)
                             t.U8(1) : t.Bytes(New Byte() {&H74, 0, 0, 4})
                             t.BVarChar("Microsoft SQL Server")
                             t.Bytes(New Byte() {15, 0, 7, 208})
                         End Sub)
    End Sub

    Public Function ErrorToken(message As String, Optional number As Integer = 50000) As TokenWriter
        WithLength(&HAA, Sub(t)
                             ' Severity is fixed at 16, state and line at 1, and the server name
                             ' at MONITOROC for every error, whereas SQL Server sets these for
                             ' each error.
                             t.Bytes(BitConverter.GetBytes(number)) : t.U8(1) : t.U8(16)
                             t.UsVarChar(message) : t.BVarChar("MONITOROC") : t.BVarChar("")
                             t.Bytes(BitConverter.GetBytes(1))
                         End Sub)
        Return Me
    End Function

    Public Function Done(status As Integer, curCmd As Integer, rows As Long) As TokenWriter
        U8(&HFD) : U16(status) : U16(curCmd) : Bytes(BitConverter.GetBytes(rows))
        Return Me
    End Function

    Private Enum Kind
        Int
        BigInt
        Dec
        Float
        Bit
        Day
        Stamp
        Text
    End Enum

    ' COLMETADATA, then a ROW a row; returns the row count. Decimal columns take the largest
    ' scale found in their values.
    Public Function ResultSet(rd As NpgsqlDataReader, names As Dictionary(Of String, String)) As Integer
        Dim n As Integer = rd.FieldCount
        Dim kinds(n - 1) As Kind
        For i As Integer = 0 To n - 1
            Select Case rd.GetDataTypeName(i).Split("("c)(0)
                Case "smallint", "integer" : kinds(i) = Kind.Int
                Case "bigint" : kinds(i) = Kind.BigInt
                Case "numeric" : kinds(i) = Kind.Dec
                Case "real", "double precision" : kinds(i) = Kind.Float
                Case "boolean" : kinds(i) = Kind.Bit
                Case "date" : kinds(i) = Kind.Day
                Case "timestamp without time zone", "timestamp with time zone" : kinds(i) = Kind.Stamp
                Case Else : kinds(i) = Kind.Text
            End Select
        Next
        Dim rows As New List(Of Object())
        While rd.Read()
            Dim vals(n - 1) As Object
            For i As Integer = 0 To n - 1
                vals(i) = If(rd.IsDBNull(i), Nothing, If(kinds(i) = Kind.Text, Convert.ToString(rd.GetValue(i), Globalization.CultureInfo.InvariantCulture), rd.GetValue(i)))
            Next
            rows.Add(vals)
        End While
        Dim scales(n - 1) As Integer
        For i As Integer = 0 To n - 1
            If kinds(i) = Kind.Dec Then
                For Each r In rows
                    If r(i) IsNot Nothing Then scales(i) = Math.Max(scales(i), (Decimal.GetBits(CDec(r(i)))(3) >> 16) And 255)
                Next
            End If
        Next

        U8(&H81) : U16(n)
        For i As Integer = 0 To n - 1
            Bytes(BitConverter.GetBytes(0)) : U16(&H9)
            Select Case kinds(i)
                Case Kind.Int : U8(&H26) : U8(4)
                Case Kind.BigInt : U8(&H26) : U8(8)
                ' Decimal columns are always declared with precision 38 and the widest scale found
                ' in the rows, not with the column's own precision and scale as SQL Server reports
                ' them.
                Case Kind.Dec : U8(&H6A) : U8(17) : U8(38) : U8(scales(i))
                Case Kind.Float : U8(&H6D) : U8(8)
                Case Kind.Bit : U8(&H68) : U8(1)
                Case Kind.Day : U8(&H28)
                Case Kind.Stamp : U8(&H6F) : U8(8)
                Case Kind.Text : U8(&HE7) : U16(8000) : Bytes(Collation)
            End Select
            Dim name As String = rd.GetName(i)
            Dim original As String = Nothing
            If names.TryGetValue(name.ToLowerInvariant(), original) AndAlso name = original.ToLowerInvariant() Then name = original
            BVarChar(name)
        Next

        For Each r In rows
            U8(&HD1)
            For i As Integer = 0 To n - 1
                Dim v As Object = r(i)
                Select Case kinds(i)
                    Case Kind.Int
                        If v Is Nothing Then U8(0) Else U8(4) : Bytes(BitConverter.GetBytes(Convert.ToInt32(v)))
                    Case Kind.BigInt
                        If v Is Nothing Then U8(0) Else U8(8) : Bytes(BitConverter.GetBytes(Convert.ToInt64(v)))
                    Case Kind.Dec
                        If v Is Nothing Then
                            U8(0)
                        Else
                            Dim d As Decimal = CDec(v)
                            Dim scaled As BigInteger = New BigInteger(Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, scales(i)))))
                            Dim mag(15) As Byte
                            Dim b As Byte() = scaled.ToByteArray()
                            Array.Copy(b, mag, Math.Min(16, b.Length))
                            U8(17) : U8(If(d < 0, 0, 1)) : Bytes(mag)
                        End If
                    Case Kind.Float
                        If v Is Nothing Then U8(0) Else U8(8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
                    Case Kind.Bit
                        If v Is Nothing Then U8(0) Else U8(1) : U8(If(CBool(v), 1, 0))
                    Case Kind.Day
                        If v Is Nothing Then
                            U8(0)
                        Else
                            Dim days As Integer = CInt((ToDateTime(v).Date - New DateTime(1, 1, 1)).TotalDays)
                            U8(3) : U8(days) : U8(days >> 8) : U8(days >> 16)
                        End If
                    Case Kind.Stamp
                        If v Is Nothing Then
                            U8(0)
                        Else
                            Dim dt As DateTime = ToDateTime(v)
                            Dim days As Integer = CInt(Math.Floor((dt.Date - New DateTime(1900, 1, 1)).TotalDays))
                            Dim ticks As Integer = CInt(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                            U8(8) : Bytes(BitConverter.GetBytes(days)) : Bytes(BitConverter.GetBytes(ticks))
                        End If
                    Case Kind.Text
                        If v Is Nothing Then
                            U16(&HFFFF)
                        Else
                            Dim s As String = CStr(v)
                            ' Strings longer than 4000 characters are cut, since every text column
                            ' is declared with an 8000-byte maximum; SQL Server would send a
                            ' longer value of a MAX column in full.
                            If s.Length > 4000 Then s = s.Substring(0, 4000)
                            U16(s.Length * 2) : Bytes(Encoding.Unicode.GetBytes(s))
                        End If
                End Select
            Next
        Next
        Return rows.Count
    End Function

    Private Shared Function ToDateTime(v As Object) As DateTime
        If TypeOf v Is DateOnly Then Return CType(v, DateOnly).ToDateTime(TimeOnly.MinValue)
        Return CDate(v)
    End Function

End Class
