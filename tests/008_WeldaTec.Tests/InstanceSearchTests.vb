Imports Xunit

''' <summary>
''' The search for SQL Server instances ("...") of frm_MM, answered by the SQL Server stand-in's
''' Browser (SSRP) on the UDP port that SQLBROWSER_ENDPOINT names.
''' </summary>
Public Class InstanceSearchTests

    <Fact>
    Public Sub Search_ListsTheStandInInstanceInTheServerBox()
        Using standIn As New SqlServerStandInProcess
            Environment.SetEnvironmentVariable("SQLBROWSER_ENDPOINT", "127.0.0.1:" & standIn.BrowserPort)
            Dim frm As New frm_MM
            frm.Show()
            Dim boxes As New MessageBoxWatch(frm)
            Try
                frm.btnListSQLSrvInstanzes.PerformClick()
                Assert.Empty(boxes.Texts)
                Assert.Contains(Environment.MachineName & "\MSSQLSERVER", frm.cboSqlSrvName.Items.Cast(Of String))
            Finally
                boxes.Dispose()
                frm.Close()
                Environment.SetEnvironmentVariable("SQLBROWSER_ENDPOINT", Nothing)
            End Try
        End Using
    End Sub

End Class
