Partial Class frm_MM
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnStartTransfer As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtAccDBFullPath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSqlSrvUser As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtSqlSrvPassword As System.Windows.Forms.TextBox
    Friend WithEvents cbxSqlSrvTrustedConnection As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtAccDBPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectAccDBPath As System.Windows.Forms.Button
    Friend WithEvents pgbRecords As System.Windows.Forms.ProgressBar
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblCurTblName As System.Windows.Forms.Label
    Friend WithEvents txtSqlSrvPort As System.Windows.Forms.TextBox
    Friend WithEvents pgbTables As System.Windows.Forms.ProgressBar
    Friend WithEvents lblWorkIndic As System.Windows.Forms.Label
    Friend WithEvents cboBlkCpyBatchSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnListSQLSrvInstanzes As System.Windows.Forms.Button
    Friend WithEvents cboSqlSrvName As System.Windows.Forms.ComboBox
    Friend WithEvents gbxSQLServerLogin As System.Windows.Forms.GroupBox
    Friend WithEvents cboSqlSrvDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents btnStartCreateDataBase As System.Windows.Forms.Button
    Friend WithEvents lblSQLServerVerbindung As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnTestSqlSrvCnn As System.Windows.Forms.Button
    Friend WithEvents txtSqlSrvInfosShow As System.Windows.Forms.TextBox
    Friend WithEvents btnTools As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnCreateSBSysAdminLogin As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblAccDBInfoShow As System.Windows.Forms.Label
    Friend WithEvents cbxOpenAccessDBExclusive As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cboBlkCpyTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents btnSqlDBTools As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnAccDBTools As System.Windows.Forms.Button
    Friend WithEvents lbxExistDBList As System.Windows.Forms.ListBox
    Friend WithEvents btnCreateIXLAROUpdShareFolder As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSQLSrvConfigMgr As System.Windows.Forms.Button
    Friend WithEvents btnStartCreateDataBases As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnSqlSrvInstall As System.Windows.Forms.Button
    Friend WithEvents btnFileServerCopy As System.Windows.Forms.Button
    Friend WithEvents btnCreateSBUsrLogInList As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbxRecoverMode As System.Windows.Forms.CheckBox
    Friend WithEvents cbxSkipPrepareHistroyDB As CheckBox
    Friend WithEvents cbxUse500DBsMigr As CheckBox

    Public Enum TransferModeEnum As Integer
        InitTransfer = 1
        HistoryRecover = 2
    End Enum

    Public Enum WAEDBNameEnum As Integer
        WAESB = 1
        WAESBUsrLog = 8
        IXLAROSecPha = 12
        WAEHL7 = 7
        WAEABDA = 3
        IXLAROToolTbl = 11
    End Enum
End Class
