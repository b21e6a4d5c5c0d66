''' <summary>
''' Tests the four sales follow-up jobs against one seeded dataset. NewSales wipes and refills the
''' calendar, catalogues, agent structure, copy recipients and five orders, then returns a window on
''' server202. Each test clicks a job button, reads the grid through Rows, and checks any rows
''' written to hist_seguim_vtas and the headers of the mail the job sends. Every date is relative to
''' Today, with Start three working days back, so the expectations hold on any day.
''' </summary>
Public Class VentasTests

    ''' <summary>
    ''' Computed once, when the class is first used, and shared by every test and by NewSales.
    ''' </summary>
    Private Shared ReadOnly Start As Date = ThreeWorkingDaysBack()

    ' The oldest of the last three working days (Monday to Friday) up to today.
    Private Shared Function ThreeWorkingDaysBack() As Date
        ' Today counts as one when it is a weekday. On a Monday the count is Monday 1, Friday 2,
        ' Thursday 3, so Start is Thursday. On a Saturday it skips to Friday 1, Thursday 2,
        ' Wednesday 3.
        Dim d As Date = Today, n As Integer = 0
        Do
            If d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday Then n += 1
            If n = 3 Then Return d
            d = d.AddDays(-1)
        Loop
    End Function

    Private Shared Function Ymd(d As Date) As Integer
        ' Gives the eight-digit integer year*10000 + month*100 + day, the form used for orddate,
        ' invdate and fecha_ov.
        Return CInt(Format(d, "yyyyMMdd"))
    End Function

    ''' <summary>
    ''' The order and invoice numbers reuse the last three digits of po, so 4500101 gives
    ''' ORD000000101, and FAC000000101 only when invdate is given. entereddate is 09:00 on orddate
    ''' and shipdate is two days later at 14:30. The Object cast keeps a missing invdate as Nothing,
    ''' which Pg binds as DBNull. Without the cast, If would infer Integer and store 0.
    ''' </summary>
    Private Shared Sub Order(source As String, po As String, agent As String, customer As String, orddate As Date, grc As Decimal, win As Decimal, Optional invdate As Date? = Nothing)
        Pg("insert into datamart.orders_hdr (source, ponumber, ordnumber, customer, bilname, shipto, shplocation, salesper1, reference, items, grcbase1, winbase1, " &
           "orderdate, orddate, entereddate, invnumber, invdate, status, shproute, shipdate, shipment, evidence) " &
           "values (@p0, @p1, @p2, @p3, @p4, '', 'CDMX', @p5, 'PEDIDO MSTR 55', 3, @p6, @p7, @p8, @p8, @p9, @p10, @p11, 'Abierta', 'R1', @p12, 77, '')",
           source, po, "ORD000000" & po.Substring(po.Length - 3), customer, "Cliente " & customer & ", S.A. DE C.V.", agent, grc, win, Ymd(orddate),
           orddate.AddHours(9), If(invdate.HasValue, "FAC000000" & po.Substring(po.Length - 3), Nothing), If(invdate.HasValue, CType(Ymd(invdate.Value), Object), Nothing), orddate.AddDays(2).AddHours(14.5))
    End Sub

    Private Shared Function Rows(frm As Global.MonitorOC.MonitorOC, ParamArray cols As String()) As String()
        ' Joins the chosen columns of each grid row with "|". A DBNull cell becomes an empty
        ' string.
        Dim dt As DataTable = frm.MtrGrid3.DataSource
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", cols.Select(Function(c) r(c).ToString()))).ToArray()
    End Function

    Private Shared Function NewSales() As Global.MonitorOC.MonitorOC
        Clear("datamart.calendario", "datamart.orders_hdr", "datamart.orders_txt", "datamart.catalogos", "datamart.estructura", "datamart.gestion_oc",
              "datamart.hist_seguim_vtas", "datamart.configuracion", "landador.arsap")
        ' Sixteen calendar days, from 12 back to 3 ahead. Day numbers run 1 to 7 with Sunday
        ' mapped from 0 to 7.
        For i As Integer = -12 To 3
            Dim d As Date = Today.AddDays(i)
            Pg("insert into datamart.calendario values (@p0, @p1, @p2)", d, Format(d, "yyyyMMdd"), If(d.DayOfWeek = DayOfWeek.Sunday, 7, CInt(d.DayOfWeek)))
        Next
        Pg("insert into datamart.catalogos (tipo, clave, estatus) values ('MOD', 'CMOD', 1), ('ECO', 'CECO', 1)")
        ' The agent name is stored with trailing spaces, while the mail subject asserts it
        ' unpadded.
        Pg("insert into landador.arsap values ('V0000100', 'Agente Uno   ')")
        Pg("insert into datamart.estructura values (0, 'V0000100', 'Agente Uno', 'uno@company.example'), (49, 'MOD', 'Modelorama', ''), (11, 'ECOMM', 'Tienda en linea', ''), (45, 'LGS', 'Logistica', '')")
        ' One copy recipient per channel: the agent code, MOD, LGS and ECOMM.
        Pg("insert into datamart.configuracion (tipo, nombre, regla, descrip, valor, req) values ('CCP', 'COPIA_VENTASDIA', @p0, 'Jefe', 'jefe@company.example', 1), ('CCP', 'COPIA_VENTASDIA', @p1, 'Jefe', 'jefe@company.example', 1), " &
           "('CCP', 'COPIA_VENTASDIA', @p2, 'Jefe', 'jefe@company.example', 1), ('CCP', 'COPIA_VENTASDIA', @p3, 'Jefe', 'jefe@company.example', 1)", "V0000100", "MOD", "LGS", "ECOMM")
        ' Five orders. 101 is at Start. 102 is today and invoiced today. 103 falls a week before
        ' Start and is expected to appear nowhere. 104 is a SOR order with a CMOD customer under
        ' another agent. 105 is an ECO order at Start, invoiced today.
        Order("WAL", "4500101", "V0000100", "C1", Start, 100, 50)
        Order("WAL", "4500102", "V0000100", "C1", Today, 0, 200, Today)
        Order("WAL", "4500103", "V0000100", "C1", Start.AddDays(-7), 9, 9)
        Order("SOR", "4500104", "V0000200", "CMOD", Today, 5, 5)
        Order("ECO", "4500105", "V0000014", "CECO", Start, 30, 0, Today)
        ' Done last, so mails sent by earlier tests have landed and are removed before the job
        ' runs.
        ClearMail()
        Return NewWindow(server202:=True)
    End Function

    <Fact>
    Public Sub VentasAgeListsEachAgentsOrdersWithDailyTotalsAndMailsTheAgent()
        Using frm = NewSales()
            frm.MBtnVentasAGE.PerformClick()
            ' Dates run newest first, each led by a TOTAL row with the day's amount and order
            ' count: 100 + 50 gives $150.00 for Start. factura shows the invoice suffix, or the
            ' status when there is no invoice. Order 103 is absent.
            Assert.Equal({Ymd(Today) & "|(TOTAL) ====== $200.00 ======|====== (1)|0.00|200.00|", Ymd(Today) & "|(C1) Cliente C1, CDMX|102 {3}||200.00|102",
                          Ymd(Start) & "|(TOTAL) ====== $150.00 ======|====== (1)|100.00|50.00|", Ymd(Start) & "|(C1) Cliente C1, CDMX|101 {3}|100.00|50.00|Abierta"},
                         Rows(frm, "fecha_ov", "cliente", "num_ov", "aba", "vin", "factura"))
            Dim mail = MailWith("Seguimiento de Ventas (" & Ymd(Today) & ") - Agente Uno")
            ' The agent in To, the copies in Bcc.
            Assert.Equal("uno@company.example, jefe@company.example", Header(mail, "X-Rcpt-To"))
            Assert.Equal("""Agente Uno"" <uno@company.example>", Header(mail, "To"))
            Assert.Null(Header(mail, "Cc"))
            Assert.Contains("<td>102 {3}</td>", mail)
            Assert.Equal("Ult. Ejec. = " & Format(Now, "HH:mm"), frm.MLblLast.Text)
        End Using
    End Sub

    <Fact>
    Public Sub VentasModRebuildsOnlyTodaysFollowUpAndShowsTheOrderOnItsNewestRow()
        Using frm = NewSales()
            ' Gives order 101 an order text and a service value of 95, which the rebuilt follow-up
            ' row is expected to pick up.
            Pg("insert into datamart.orders_txt (origen, num_oc, fecha_oc, fecha_canc, upc, fecha_reg) values ('WAL', '4500101', @p0, @p1, '1', @p2)",
               Format(Start, "yyyyMMdd"), Format(Start.AddDays(5), "yyyyMMdd"), Start)
            Pg("insert into datamart.gestion_oc values ('WAL-01', '4500101', 95)")
            ' Seeds two follow-up rows for the same order. Yesterday's row must come out
            ' untouched. Today's row is rebuilt with num_ov 000101 in place of 999999, plus serv,
            ' aba, vin and a cita taken from shipdate.
            Pg("insert into datamart.hist_seguim_vtas (tipo, fecha_oc, origen, num_oc, num_ov, fecha_reg) values ('OC', @p0, 'WAL', '4500101', '000101', @p1), ('OC', @p0, 'WAL', '4500101', '999999', @p2)",
               Format(Start, "yyyyMMdd") & " {5}", Today.AddDays(-1).AddHours(8), Now)
            frm.MBtnVentasMOD.PerformClick()
            Dim hist = Pg("select to_char(fecha_reg, 'YYYYMMDD'), fecha_oc, num_ov, serv, aba, vin, factura, cita from datamart.hist_seguim_vtas order by hist_id")
            Assert.Equal({Format(Today.AddDays(-1), "yyyyMMdd") & "|" & Format(Start, "yyyyMMdd") & " {5}|000101|||||",
                          Format(Today, "yyyyMMdd") & "|" & Format(Start, "yyyyMMdd") & " {5}|000101|95|100.00|50.00||" & Start.AddDays(2).ToString("ddMMM", Globalization.CultureInfo.InvariantCulture) & " 14:30"},
                         hist.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
            ' The order's fields appear only on its newest row, and the older row shows them
            ' blank.
            Assert.Equal({"WAL|4500101|000101|95", "||000101|"}, Rows(frm, "origen", "num_oc", "num_ov", "serv"))
            Dim mail = MailWith("Seguimiento de Ventas (" & Ymd(Today) & ") - Modelorama")
            ' Unlike the agent mail, the MOD copy goes in Cc.
            Assert.Equal("""Jefe"" <jefe@company.example>", Header(mail, "Cc"))
        End Using
    End Sub

    <Fact>
    Public Sub VentasLgsAndEcommListTheirChannelsOrdersWithTheDaysToInvoice()
        Using frm = NewSales()
            frm.MBtnVentasLGS.PerformClick()
            ' For LGS the cliente drops the location, and factura is empty for the uninvoiced
            ' order.
            Assert.Equal({Ymd(Today) & "|(C1) Cliente C1|102 {3}|102", Ymd(Start) & "|(C1) Cliente C1|101 {3}|"}, Rows(frm, "fecha_ov", "cliente", "num_ov", "factura"))
            Assert.NotNull(MailWith(") - Logistica"))

            frm.MBtnEComm.PerformClick()
            ' Only order 105 belongs to this channel. fecha_ov comes from entereddate at 09:00.
            ' The asserted +2d holds on any weekday because it equals the working days from Start
            ' to today, not the calendar days.
            Assert.Equal({Start.ToString("ddMMM", Globalization.CultureInfo.InvariantCulture) & " 09:00|(CECO) Cliente CECO|105 {3}|105 (+2d)"}, Rows(frm, "fecha_ov", "cliente", "num_ov", "factura"))
            Assert.NotNull(MailWith(") - Tienda en linea"))
        End Using
    End Sub

End Class
