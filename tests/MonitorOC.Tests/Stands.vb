Imports Npgsql

' Test helpers: the window as the program makes it, pointed at the stand-ins on this machine, and
' the PostgreSQL database behind the SQL Server stand-in, reached with parameters.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Stands

    Public Const PgConn As String = "Host=127.0.0.1;Port=5433;Username=postgres;Database=monitoroc"

    Public Function NewWindow(Optional server202 As Boolean = False) As Global.MonitorOC.MonitorOC
        Environment.SetEnvironmentVariable("MONITOROC_DATASERVER", "127.0.0.1")
        Environment.SetEnvironmentVariable("MONITOROC_SMTPHOST", "localhost")
        Environment.SetEnvironmentVariable("MONITOROC_FTPHOST", "127.0.0.1:2121")
        Dim frm As New Global.MonitorOC.MonitorOC()
        frm.Show()
        Application.DoEvents()
        frm.MCBxDataServer.SelectedIndex = If(server202, 1, 0)
        Return frm
    End Function

    ' A private field of the object, such as the window's dtArchivos or tgtDatabase.
    Public Function Field(obj As Object, name As String) As Object
        Return obj.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(obj)
    End Function

    ' Runs one statement with @p0, @p1... bound to the values.
    Public Function Pg(sql As String, ParamArray values As Object()) As DataTable
        Using cn As New NpgsqlConnection(PgConn)
            cn.Open()
            Using cmd As New NpgsqlCommand(sql, cn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
                Next
                Dim dt As New DataTable()
                Using rd = cmd.ExecuteReader()
                    dt.Load(rd)
                End Using
                Return dt
            End Using
        End Using
    End Function

    Public Sub Clear(ParamArray tables As String())
        For Each t In tables
            Pg("delete from " & t)
        Next
    End Sub

End Module

Public Module Waits

    Public Const MailFolder As String = "/tmp/monitoroc-mail"

    ' Pumps the window's messages until the condition holds (the mail is sent asynchronously).
    Public Function WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            If cond() Then Return True
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop While Now < until
        Return cond()
    End Function

    ' Lets the mails still on their way land, then empties the folder.
    Public Sub ClearMail()
        WaitFor(Function() False, 2)
        IO.Directory.CreateDirectory(MailFolder)
        For Each f In IO.Directory.GetFiles(MailFolder)
            IO.File.Delete(f)
        Next
    End Sub

    ' The mails kept by the SMTP stand-in, oldest first.
    Public Function Mails() As String()
        Return IO.Directory.GetFiles(MailFolder, "*.eml").OrderBy(Function(f) f).Select(Function(f) IO.File.ReadAllText(f)).ToArray()
    End Function

    ' The first mail that holds the text, once the stand-in has it (Nothing after 20 s).
    Public Function MailWith(text As String) As String
        WaitFor(Function() Mails().Any(Function(m) m.Contains(text)))
        Return Mails().FirstOrDefault(Function(m) m.Contains(text))
    End Function

    Public Function Header(mail As String, name As String) As String
        Dim m = Text.RegularExpressions.Regex.Match(mail, "^" & name & ": (.*(?:\r\n[ \t].*)*)", Text.RegularExpressions.RegexOptions.Multiline)
        Return If(m.Success, Text.RegularExpressions.Regex.Replace(m.Groups(1).Value, "\r\n[ \t]+", " ").TrimEnd(ChrW(13)), Nothing)
    End Function

End Module

Public Module Dialogs

    ' Runs the action, closing each message box it opens; returns them as "caption: text".
    Public Function Closing(action As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                     shown.Add(f.Text & ": " & Field(f, "msgbox_text"))
                                     f.Close()
                                 Next
                             End Sub
        tmr.Start()
        Try
            action()
        Finally
            tmr.Dispose()
        End Try
        Return shown
    End Function

End Module
