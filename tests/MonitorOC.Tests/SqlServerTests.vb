Imports System.Data.SqlClient

''' <summary>
''' Exercises InitForm's loading of tables and ExecSQL against the SQL Server data server.
''' </summary>
Public Class SqlServerTests

    <Fact>
    Public Sub LoadDataReadsTheConfiguredChainsAndTheEmptyTables()
        Clear("datamart.configuracion")
        ' Two chains have req 1 and are bound as parameters. LIV has req 0 and is expected to be
        ' left out.
        Pg("insert into datamart.configuracion (tipo, nombre, regla, descrip, valor, req) values ('DAT', 'MONITOR_OC', @p0, @p1, @p2, 1), ('DAT', 'MONITOR_OC', @p3, @p4, @p5, 1), ('DAT', 'MONITOR_OC', 'LIV', 'Liverpool', '\LIV', 0)",
           "WAL", "Walmart", "\WAL", "CHD", "Chedraui", "\CHD")
        Using frm = NewWindow()
            frm.InitForm()
            Dim dtTiendas As DataTable = Field(frm, "dtTiendas")
            Assert.Equal({"CLAVE", "TIENDA", "ULT_EJECUCION", "INF", "RUTA"}, dtTiendas.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            ' WAL was inserted first, yet CHD comes first, so the rows arrive ordered by CLAVE.
            Assert.Equal({"CHD", "WAL"}, dtTiendas.Rows.Cast(Of DataRow).Select(Function(r) r("CLAVE").ToString()))
            Assert.Equal("\WAL", dtTiendas.Rows(1)("RUTA"))
            Assert.Equal(GetType(Integer), dtTiendas.Columns("INF").DataType)

            Dim dtArchivos As DataTable = Field(frm, "dtArchivos")
            ' dtArchivos starts empty but already typed, with FechaOC as Date.
            Assert.Equal(0, dtArchivos.Rows.Count)
            Assert.Equal(GetType(Date), dtArchivos.Columns("FechaOC").DataType)
            Dim dtGrid As DataTable = frm.MtrGrid3.DataSource
            Assert.Equal(0, dtGrid.Rows.Count)
            Assert.Equal("NUM_OC", dtGrid.Columns(3).ColumnName)
        End Using
    End Sub

    <Fact>
    Public Sub AFailingStatementComesBackWithTheBackendMessage()
        Clear("datamart.configuracion")
        ' The two rows with req 1 are the ones the later update is expected to count.
        Pg("insert into datamart.configuracion (tipo, req) values (@p0, 1), (@p0, 1)", "DAT")
        Using frm = NewWindow()
            ' ExecSQL lets the SqlException through, carrying the server's message that names the
            ' missing table.
            Dim ex = Assert.Throws(Of SqlException)(Function() frm.ExecSQL("delete tabla_que_no_existe"))
            Assert.Contains("tabla_que_no_existe", ex.Message)
            ' ExecSQL returns the number of affected rows: the two seeded above.
            Assert.Equal(2, frm.ExecSQL("update configuracion set req = req where req = 1"))
        End Using
    End Sub

End Class
