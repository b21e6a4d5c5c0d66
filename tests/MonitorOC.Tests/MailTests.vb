Public Class MailTests

    <Fact>
    Public Sub TryMail()
        ClearMail()
        Clear("datamart.configuracion")
        Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_OC', 'Ana', 'ana@company.example', 1, 1), ('CCP', 'MONITOR_OC', 'Beto', 'beto@company.example', 1, 1)")
        Using frm = NewWindow()
            frm.TabularMetroGrid(frm.MtrGrid3, "select regla as CLAVE from configuracion", Drawing.Color.Blue)
            frm.SMTPEmailSend("OC", 1)
            Dim m = Mails()
            Assert.Single(m)
            Console.WriteLine(m(0))
        End Using
    End Sub

End Class
