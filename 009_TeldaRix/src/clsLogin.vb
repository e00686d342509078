Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Exposes the login settings to COM clients under fixed class, interface and event identifiers, so
''' clients that refer to these identifiers keep finding this class as long as the three constants
''' below stay unchanged.
''' </summary>
<ComClass(clsLogIn.ClassId, clsLogIn.InterfaceId, clsLogIn.EventsId), ComVisible(True)>
Public Class clsLogIn

#Region "COM GUIDs"
    Public Const ClassId As String = "BF56DCB8-3B52-43F7-AC7B-BC8199264FF0"
    Public Const InterfaceId As String = "9661AEAA-A7E8-4202-B2D0-955FCADFFCFF"
    Public Const EventsId As String = "A670FE3A-0A4B-42D5-A925-2917BA0C0DAA"
#End Region

#Region "NET Enums"
    ''' <summary>
    ''' Passed to ShowLogInDlg to restrict which authentication the dialog offers; any value other
    ''' than Both locks the mode switch in the dialog.
    ''' </summary>
    Public Enum AuthentModeEnum
        SQLServerUser = 1
        TrustedConnection = 2   'allowed only
        Both = 3
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' May hold "server" or "server,port". The two read-only properties below split this on the
    ''' comma, and CreateConnectionSql uses the whole string as the data source.
    ''' </summary>
    Private _ServerAddress As String = ""   'with/without port
    Private _TrustedConnection As Boolean = False
    Private _UsrName As String = ""
    Private _PWD As String = ""
    Private _DlgResult As clsEnums.DialogResultEnum = clsEnums.DialogResultEnum.None
    ''' <summary>
    ''' Starts True, so the object counts as logged off until a dialog returns OK without a log-off
    ''' request.
    ''' </summary>
    Private _DoLogOff As Boolean = True
    Private _LogInIsValid As Boolean
    Private _AllowChangeServerAddress As Boolean = True
    Private _TestLogInExMessage As String = ""

    Public Property ServerAddress As String
        Get
            Return _ServerAddress
        End Get
        Set(value As String)
            _ServerAddress = value
        End Set
    End Property

    ''' <summary>
    ''' For example, "srv1 , 1433" gives "srv1". Only the text before the first comma is kept, and
    ''' it is trimmed.
    ''' </summary>
    Public ReadOnly Property ServerAdressWithoutPort As String
        Get
            If ServerAddress.Contains(",") Then
                Return ServerAddress.Split(","c)(0).Trim
            Else    'only Server without Port (Port = Default)
                Return ServerAddress
            End If
        End Get
    End Property

    ''' <summary>
    ''' For example, "srv1,1433" gives 1433, and "srv1" gives 0. Integer.Parse throws if the text
    ''' after the comma is not a number.
    ''' </summary>
    Public ReadOnly Property ServerAdressPort As Integer
        Get
            If ServerAddress.Contains(",") Then
                Return Integer.Parse(ServerAddress.Split(","c)(1).Trim)
            Else    'only Server without Port (Port = Default)
                Return 0
            End If
        End Get
    End Property

    'Create Server Adress String (from Properties)
    Public Sub CreateServerAdress(strServerName As String, Optional intPort As Integer = 0)
        ' A port of 0 means the default port, so no ",port" suffix is written; for example,
        ' ("srv1", 1433) gives "srv1,1433".
        If intPort <> 0 Then
            _ServerAddress = strServerName & "," & intPort.ToString
        Else    'only Servername (Port as Default)
            _ServerAddress = strServerName
        End If
    End Sub

    Public Property TrustedConnection As Boolean
        Get
            Return _TrustedConnection
        End Get
        Set(value As Boolean)
            _TrustedConnection = value
        End Set
    End Property

    Public Property UsrName As String
        Get
            Return _UsrName
        End Get
        Set(value As String)
            _UsrName = value
        End Set
    End Property

    Public Property PWD As String
        Get
            Return _PWD
        End Get
        Set(value As String)
            _PWD = value
        End Set
    End Property

    Public ReadOnly Property DlgResult As clsEnums.DialogResultEnum
        Get
            Return _DlgResult
        End Get
    End Property

    Public ReadOnly Property DoLogOff As Boolean
        Get
            Return _DoLogOff
        End Get
    End Property

    Public ReadOnly Property LogInIsValid As Boolean
        Get
            Return _LogInIsValid
        End Get
    End Property

    Public Property AllowChangeServerAddress As Boolean
        Get
            Return _AllowChangeServerAddress
        End Get
        Set(value As Boolean)
            _AllowChangeServerAddress = value
        End Set
    End Property

    Public Property TestLogInExMessage As String
        Get
            Return _TestLogInExMessage
        End Get
        Set(value As String)
            _TestLogInExMessage = value
        End Set
    End Property

#End Region

#Region "public Runtime-Contants"
    ''' <summary>
    ''' Written into UsrName and PWD by SetLogOffValues, so a caller can tell a log-off apart from
    ''' real credentials by comparing against GetLogOffKeyString.
    ''' </summary>
    Public Const conLogOffKeyString As String = "$LOGOFF$"
#End Region

    Public Function GetLogOffKeyString() As String
        Return conLogOffKeyString
    End Function


    ''' <summary>
    ''' Sets up the dialog from the defaults, shows it modally, and copies the entered values into
    ''' the fields only when the result is OK. The result is returned as a Windows Forms
    ''' DialogResult.
    ''' </summary>
    Public Function ShowLogInDlg(Optional strDlgInfoText As String = "",
                                 Optional strServerAddressDft As String = "",
                                 Optional strUsrNameDft As String = "",
                                 Optional blnTrustedConnectionDft As Boolean = False,
                                 Optional intAuthentMode As AuthentModeEnum = AuthentModeEnum.Both,
                                 Optional blnAllowChangeServerAdress As Boolean = True) As System.Windows.Forms.DialogResult

        Dim frmLiDlg As New frmLoginDlg
        If Not String.IsNullOrEmpty(strDlgInfoText) Then
            frmLiDlg.lblDlgInfoText.Text = strDlgInfoText
        End If

        ' A supplied server address becomes the only preset list entry, and the caller decides
        ' whether it may be changed; with no address, changing it is always allowed so the user
        ' can enter one.
        If Not String.IsNullOrEmpty(strServerAddressDft) Then
            frmLiDlg.ctlServerAddress.Items.Add(strServerAddressDft)
            frmLiDlg.ServerAddress = strServerAddressDft
            AllowChangeServerAddress = blnAllowChangeServerAdress
        Else    'when Server empty allow Change Server Address
            AllowChangeServerAddress = True
        End If

        ' With a single allowed mode the trusted checkbox is disabled. TrustedConnection mode also
        ' disables the user and password panel, fills in the current Windows user and moves focus
        ' straight to OK.
        If intAuthentMode <> AuthentModeEnum.Both Then  'allow only one Mode
            frmLiDlg.ctlTrustedConnection.Enabled = False
            If intAuthentMode = AuthentModeEnum.TrustedConnection Then
                frmLiDlg.PanelUsrAndPwd.Enabled = False
                frmLiDlg.TrustedConnection = True  'always the actual User
                frmLiDlg.UsrName = clsEnvironmet.GetUserName  'always the actual User
                frmLiDlg.ControlNameInitFocus = "ctlOK"
            Else    'UserName-Password Connection
                frmLiDlg.PanelUsrAndPwd.Enabled = True
                ' If no user name is given, the current environment user is offered as the
                ' default.
                If String.IsNullOrEmpty(strUsrNameDft) Then strUsrNameDft = clsEnvironmet.GetUserName
                frmLiDlg.UsrName = strUsrNameDft 'UsrName
                frmLiDlg.ControlNameInitFocus = "ctlUsrName"
            End If
        Else    'both Modes are allowed
            ' When both modes are allowed, blnTrustedConnectionDft only chooses the starting mode;
            ' the user can still switch it.
            If blnTrustedConnectionDft Then
                frmLiDlg.TrustedConnection = True  'True always the actual User 
                frmLiDlg.ControlNameInitFocus = "ctlOK"
            Else    'UserName-Password Connection
                If String.IsNullOrEmpty(strUsrNameDft) Then strUsrNameDft = clsEnvironmet.GetUserName
                frmLiDlg.UsrName = strUsrNameDft    'UsrName
                frmLiDlg.ControlNameInitFocus = "ctlUsrName"
            End If
        End If

        ' Applied after the branches above, because they may have changed
        ' AllowChangeServerAddress; this property also covers the button that lists SQL Server
        ' instances.
        frmLiDlg.ctlServerAddress.Enabled = _AllowChangeServerAddress
        frmLiDlg.btnListSQLSrvInstances.Enabled = _AllowChangeServerAddress

        frmLiDlg.ShowDialog()

        ' The dialog result is converted by its numeric value into the project's own enum and back
        ' again on return.
        _DlgResult = CType(frmLiDlg.DialogResult, clsEnums.DialogResultEnum)

        If _DlgResult = clsEnums.DialogResultEnum.OK Then
            ' A log-off chosen in the dialog still returns OK but stores the marker values instead
            ' of credentials.
            If frmLiDlg.DoLogOff Then
                SetLogOffValues()
            Else
                _DoLogOff = False
                _ServerAddress = frmLiDlg.ServerAddress
                _TrustedConnection = frmLiDlg.TrustedConnection
                ' For a trusted connection, the stored user name is always the current user and
                ' the password is cleared, whatever the form contained.
                If Not _TrustedConnection Then
                    _UsrName = frmLiDlg.UsrName
                    _PWD = frmLiDlg.PWD
                Else
                    _UsrName = clsEnvironmet.GetUserName  'always the actual User
                    _PWD = ""  'always the actual User
                End If
            End If
        End If
        ' The form is disposed only after all its values have been read above.
        frmLiDlg.Dispose()
        frmLiDlg = Nothing

        Return CType(_DlgResult, System.Windows.Forms.DialogResult)
    End Function

    ''' <summary>
    ''' Opens and closes a connection built from the current fields to check that the login works.
    ''' It sets LogInIsValid and TestLogInExMessage and returns the exception text through the ByRef
    ''' argument; both messages are empty on success.
    ''' </summary>
    Public Function TestLoginIsValidByConnection(Optional ByRef strRet_ExMessage As String = "") As Boolean
        Dim strFchtMsg As String = ""
        ' No database is named, so the server's default database for this login is used; the
        ' application name marks this test connection.
        Dim cnnsslTestConnection As Data.SqlClient.SqlConnection = CreateConnectionSql("", My.Application.Info.AssemblyName & "- Test Login is valid")
        Try
            cnnsslTestConnection.Open()
            cnnsslTestConnection.Close()

            _LogInIsValid = True
            strRet_ExMessage = ""
            _TestLogInExMessage = ""
            Return True
        Catch ex As Exception
            '<assign Ex(message) to outputparam>
            _LogInIsValid = False
            strRet_ExMessage = ex.Message
            _TestLogInExMessage = strRet_ExMessage

            Return False
        Finally
            ' Dispose in Finally releases the connection on both the success and the failure path.
            If cnnsslTestConnection IsNot Nothing Then
                cnnsslTestConnection.Dispose() 'Closes the connection to the database. This is the preferred method of closing any open connection.
            End If
        End Try
    End Function

    ''' <summary>
    ''' Hidden from COM because it returns the SqlClient-specific type; COM clients use
    ''' CreateConnectionDBcnn instead.
    ''' </summary>
    <ComVisible(False)>
    Public Function CreateConnectionSql(Optional strDatabase As String = "",
                                           Optional strApplName As String = "") As Data.SqlClient.SqlConnection

        ' Returns a connection that is not yet open, and the caller must dispose it. If building
        ' the connection string fails, the error is shown and Nothing is returned.
        Dim cnn As New Data.SqlClient.SqlConnection
        Try
            Dim cnsb As New Data.SqlClient.SqlConnectionStringBuilder
            cnsb.DataSource = _ServerAddress
            ' Integrated security and the user name/password pair are mutually exclusive here, so
            ' the password is never put into a trusted connection string.
            If _TrustedConnection Then
                cnsb.IntegratedSecurity = True
            Else
                cnsb.UserID = _UsrName
                cnsb.Password = _PWD
            End If
            If Not String.IsNullOrEmpty(strDatabase) Then cnsb.InitialCatalog = strDatabase
            ' The machine name and application name let the server identify where a session comes
            ' from. The application name falls back to the assembly name when none is given.
            cnsb.WorkstationID = Environment.MachineName
            If Not String.IsNullOrEmpty(strApplName) Then
                cnsb.ApplicationName = strApplName
            Else
                cnsb.ApplicationName = My.Application.Info.AssemblyName
            End If

            cnn.ConnectionString = cnsb.ConnectionString
            cnsb = Nothing
            Return cnn
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the same connection as CreateConnectionSql, typed as the provider-neutral
    ''' DbConnection.
    ''' </summary>
    Public Function CreateConnectionDBcnn(Optional strDatabase As String = "",
                                          Optional strApplName As String = "") As Common.DbConnection
        Return CreateConnectionSql(strDatabase, strApplName)
    End Function

    ''' <summary>
    ''' Puts the object into the logged-off state: both credentials become the marker string and the
    ''' login is marked invalid. ServerAddress and TrustedConnection stay unchanged.
    ''' </summary>
    Public Sub SetLogOffValues()
        _DoLogOff = True
        _PWD = conLogOffKeyString
        _UsrName = conLogOffKeyString
        _LogInIsValid = False
    End Sub

End Class
