' Sends an HTML notification email for a named monitoring task, with the task's grid as the body
' and recipients looked up per task. One Select picks the subject text and builds the body from
' the grid bound to MtrGrid3. A second branch splits the looked-up addresses across To, CC and
' Bcc. The message then goes out over authenticated SSL SMTP on port 587. Any failure is rethrown
' to the awaiting caller after both objects are disposed.
Imports System.Net
Imports System.Net.Mail
Imports MetroFramework
Imports System.Data.OleDb

Partial Public Class MonitorOC
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Returns True only after the send completes and wait(1) returns. TotalFiles, strNombre and
    ''' strClave are passed to the recipient lookup, and strNombre and strClave are also used in the
    ''' VENTASDIA subject and routing.
    ''' </summary>
    Public Async Function SMTPEmailSend(TaskName As String, Optional TotalFiles As Integer = 0, Optional strNombre As String = Nothing, Optional strClave As String = Nothing) As Task(Of Boolean)

        Dim Mailsmtp As New SmtpClient
        Dim MailMsg As New MailMessage()
        Dim ArrayTO = New ArrayList
        Dim sSubject As String = ""

        Try

            MailMsg.Priority = Net.Mail.MailPriority.High
            MailMsg.IsBodyHtml = True
            MailMsg.From = New MailAddress("Datamart <datamart@company.example>")

            ' A TaskName that matches no case leaves the subject and body unset, but the message
            ' is still addressed and sent.
            Select Case (TaskName)

                Case "OC", "PH"
                    sSubject = "Monitoreo de Ordenes de Compra"
                    MailMsg.Subject = sSubject & " - " & Format(Now(), "dd/MM/yyyy")
                    ' Every task builds its body from the DataTable currently bound to MtrGrid3,
                    ' so the grid must be filled for this task before the call.
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "DALVOLIO"
                    sSubject = "Proceso Ventario OC Dalvolio"
                    MailMsg.Subject = sSubject & " - " & Format(Now(), "dd/MM/yyyy")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "RESGUARDOS_PROV"
                    sSubject = "Envio de Informacion de Resguardos"
                    MailMsg.Subject = "Proceso InfResguardos - " & Format(Now(), "dd/MM/yyyy")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "FACTPROV"
                    sSubject = "Registro de Facturas por Resguardo"
                    MailMsg.Subject = "Proceso Facturas/Resguardo - " & Format(Now(), "dd/MM/yyyy")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "FACTPROV_PAG"
                    sSubject = "Facturas de Proveedores Pagadas"
                    MailMsg.Subject = "Envío FacturasProv_Pagadas - " & Format(Now(), "dd/MM/yyyy")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "VENTASDIA"
                    sSubject = "Seguimiento de Ventas"
                    MailMsg.Subject = sSubject & " (" & Format(Today, "yyyyMMdd") & ") - " & strNombre
                    ' Unlike the other tasks, VENTASDIA passes the task name and today's short
                    ' date to EmailBodyGrid instead of the subject text.
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), TaskName, Today.ToShortDateString)

                Case "PEDIMENTOS"
                    sSubject = "Procesamiento de Archivos de Pedimentos ANA"
                    MailMsg.Subject = sSubject & " - " & Format(Now(), "dd/MM/yyyy HH:mm")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "DESGLOSE"
                    sSubject = "Procesamiento de Archivos de Desglose de Pagos WM"
                    MailMsg.Subject = sSubject & " - " & Format(Now(), "dd/MM/yyyy HH:mm")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "EVD"
                    sSubject = "Carga de Evidencias de Entrega"
                    MailMsg.Subject = sSubject & " - " & Format(Now(), "dd/MM/yyyy")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "BCKORD_INVDISP"
                    sSubject = "Monitoreo de Back Orders / Inventario Disponible"
                    MailMsg.Subject = sSubject & " - " & Format(Now(), "dd/MM/yyyy")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

                Case "INV_NODISP"
                    sSubject = "Inventario NO Disponible"
                    MailMsg.Subject = sSubject & " - " & Format(Now(), "dd/MM/yyyy")
                    MailMsg.Body = EmailBodyGrid(CType(MtrGrid3.DataSource, DataTable), sSubject)

            End Select

            ' Recipients are keyed by "MONITOR_" plus the task name, so the task "OC" reads the
            ' list for "MONITOR_OC".
            ArrayTO = Me.RetrieveMailAccounts("MONITOR_" & TaskName, TotalFiles, strNombre, strClave)

            ' If the list is empty, lastIndex is -1, so none of the loops below run and the
            ' message has no recipients.
            Dim lastIndex As Integer = ArrayTO.Count - 1

            If TaskName = "VENTASDIA" Then

                Select Case strClave
                    ' For these three keys, every address goes to CC and none goes to To.
                    Case "MOD", "LGS", "ECOMM"

                        For i As Integer = 0 To lastIndex
                            MailMsg.CC.Add(ArrayTO(i))
                        Next

                    Case Else

                        For i As Integer = 0 To lastIndex
                            ' The first address becomes the visible To recipient, and the rest are
                            ' sent as Bcc so they cannot see each other's addresses.
                            If i = 0 Then
                                MailMsg.To.Add(ArrayTO(i))
                            Else
                                MailMsg.Bcc.Add(ArrayTO(i))
                            End If
                        Next

                End Select

            Else

                For i As Integer = 0 To lastIndex
                    ' Only the final address goes to CC. With three addresses, the first two go to
                    ' To and the third to CC. With a single address, that address goes to CC only.
                    If i = ArrayTO.Count - 1 Then
                        MailMsg.CC.Add(ArrayTO(i))
                    Else
                        MailMsg.To.Add(ArrayTO(i))
                    End If
                Next

            End If

            Mailsmtp.Credentials = New System.Net.NetworkCredential("datamart@company.example", "<SMTP_PASSWORD>")
            Mailsmtp.Host = "smtp.office365.com"
            ' The setting MONITOROC_SMTPHOST, when set, replaces the mail server.
            If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("MONITOROC_SMTPHOST")) Then Mailsmtp.Host = Environment.GetEnvironmentVariable("MONITOROC_SMTPHOST")
            Mailsmtp.Port = 587
            Mailsmtp.DeliveryMethod = SmtpDeliveryMethod.Network
            ' Port 587 with EnableSsl makes SmtpClient upgrade the connection with STARTTLS before
            ' it authenticates.
            Mailsmtp.EnableSsl = True

            Await Mailsmtp.SendMailAsync(MailMsg)

            Mailsmtp.Dispose()
            MailMsg = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Call wait(1)

            Return True

        Catch ex As Exception
            ' Rethrow keeps the original stack trace, and the Finally block still disposes the
            ' client and the message first.
            Throw
        Finally
            Mailsmtp.Dispose()
            ' MailMsg is set to Nothing only after a successful send, so this dispose runs only on
            ' the failure path.
            If MailMsg IsNot Nothing Then MailMsg.Dispose()
        End Try

    End Function

End Class
