''' <summary>
''' Checks the addressing of the ANA notice when the reports folder is empty. A click with no
''' accounts configured sends nothing. After configuracion is seeded, the single mail goes To the
''' CCP rows of MONITOR_PEDIMENTOS with ref_id 2, in req order. The EML row goes in Cc, and the body
''' carries a pedimento table with no data rows.
''' </summary>
Public Class MailTests

    <Fact>
    Public Sub ANoticeGoesToTheConfiguredAccountsTheLastInCcAndNoneWithoutAccounts()
        Dim sDir As String = AnaTests.NewFolder()
        ' Wiping configuracion guarantees that the first click finds no accounts, so whatever mail
        ' is found later came from the second click.
        Clear("datamart.configuracion")
        ClearMail()
        Using frm = NewWindow(server202:=True)
            frm.MTxtRepANA.Text = sDir
            ' No accounts: nothing is sent.
            frm.MBtnANA.PerformClick()

            ' With no files the notice takes the accounts of ref_id 2, ordered by req, the EML last.
            Pg("insert into datamart.configuracion (tipo, nombre, descrip, valor, req, ref_id) values ('EML', 'MONITOR_PEDIMENTOS', 'Ana', 'ana@company.example', 1, 2), " &
               "('CCP', 'MONITOR_PEDIMENTOS', 'Beto', 'beto@company.example ', 1, 2), ('CCP', 'MONITOR_PEDIMENTOS', 'Caro', 'caro@company.example', 2, 2), " &
               "('CCP', 'MONITOR_PEDIMENTOS', 'Dani', 'dani@company.example', 1, 1), ('CCP', 'MONITOR_OC', 'Eva', 'eva@company.example', 1, 2)")
            frm.MBtnANA.PerformClick()
            Dim mail = MailWith("Subject: Procesamiento de Archivos de Pedimentos ANA - " & Format(Now, "dd/MM/yyyy"))
            ' Single holds only because the first click sent nothing: ClearMail had emptied the
            ' folder before it.
            Assert.Single(Mails())
            Assert.Equal("""Beto"" <beto@company.example>, ""Caro"" <caro@company.example>", Header(mail, "To"))
            Assert.Equal("""Ana"" <ana@company.example>", Header(mail, "Cc"))
            Assert.Contains("<table>", mail)
            Assert.Contains("<th>pedimento</th>", mail)
            Assert.DoesNotContain("<td>", mail)
        End Using
    End Sub

End Class
