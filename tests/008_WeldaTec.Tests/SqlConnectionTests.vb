Imports System.Data.SqlClient
Imports Xunit

''' <summary>
''' The SQL Server connection frm_MM builds from its server, port, user and password boxes.
''' </summary>
Public Class SqlConnectionTests

    <Fact>
    Public Sub CreateSqlCnn_LogsInWithThePortAndPasswordAsTyped()
        ' TestDatabases(True) starts its own SQL server process; the new login is created through
        ' sa in master.
        Using dbs As New TestDatabases(True)
            dbs.SqlScalar("master", "CREATE LOGIN [Kasse] WITH PASSWORD = 'Kas;se-1'")
            Dim frm As frm_MM = dbs.ShowMainForm()
            Try
                frm.cboSqlSrvName.Text = "127.0.0.1"
                ' The leading space checks that the port box is trimmed, and the semicolon in the
                ' password checks that it survives being put into the connection string.
                frm.txtSqlSrvPort.Text = " " & dbs.Port.ToString
                frm.txtSqlSrvUser.Text = "Kasse"
                frm.txtSqlSrvPassword.Text = "Kas;se-1"
                frm.CreateSqlCnn(True)
                frm.cnnSql.Open()
                ' SUSER_SNAME returns the login of the open session, which proves the typed user
                ' was used rather than sa.
                Assert.Equal("Kasse", CStr(New SqlCommand("SELECT SUSER_SNAME()", frm.cnnSql).ExecuteScalar))
                frm.cnnSql.Close()
            Finally
                frm.Close()
            End Try
        End Using
    End Sub

End Class
