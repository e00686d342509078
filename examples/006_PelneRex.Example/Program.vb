' Example for 006_PelneRex: does the host program's part and shows the inbox manager.
' It opens the receiver database through TeldaRix (DBSysEnum.MSAccess: the database file made
' from 006_PelneRex/db/PelneRex.sql), hands the connection and the own system IDs to frmInboxMgr,
' sets the inbox folder and the collector, and shows the form.
' Usage: 006_PelneRex.Example.exe [DBFile] [InboxDir] [CollectFromDirs (|-separated)]
Imports System.Windows.Forms

Module Program

    Sub Main(ByVal args() As String)
        Dim strDBFile As String = If(args.Length > 0, args(0), "PelneRex.db")
        Dim strInboxDir As String = If(args.Length > 1, args(1), "Inbox")
        Dim strCollectFrom As String = If(args.Length > 2, args(2), "")

        Application.EnableVisualStyles()

        Dim cnn As System.Data.Common.DbConnection =
            TeldaRix.clsDataSQLTools.CreateCnn(TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess, "", IO.Path.GetFullPath(strDBFile), "", "")

        Dim frm As New PelneRex.frmInboxMgr
        frm.cnn = cnn
        frm.DBSysID = TeldaRix.clsDataSQLTools.DBSysEnum.MSAccess
        frm.MyExtSysID = 1
        frm.MyExtApplID = 1
        frm.AllowDTransEdit = True
        frm.InboxCollector.InitSettings(IO.Path.GetFullPath(strInboxDir), strCollectFrom, "*.xml")
        ' The inbox is set after the connection: setting it lists the inbox files, which reads
        ' the sender names from the database.
        frm.InboxDir = IO.Path.GetFullPath(strInboxDir)

        Application.Run(frm)
    End Sub

End Module
