' Holds the application-wide state and helpers for the prescription transmission client. Settings
' are edited by reading and writing the application's .config XML directly; after any change the
' program restarts so My.Settings is read again. The login object is filled from settings by
' SetLoginDataAndSoftwareInfo, which AppInit runs at startup. SetLoginDataInDoc later copies that
' object into outgoing documents. Web service calls get their URL, timeout and an optional proxy
' from SetWebServiceProperties, which builds the proxy and its credentials once and reuses them in
' g_Proxy and g_NetCred.
Imports System.IO
Imports System.Math
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Xml
Imports eRezTrans.FiveRx
Imports System.Net

Module mod_Main

    Friend Const g_conSBPwd As String = "DontTouch"
    Friend Const conMaxSendBlockSizeAllowed As Integer = 300
    Friend Const g_conSendBlockFileNamePattern As String = "####-##-##.????????????????????????????????.xml"

    Public Const conFiveRxVersion_1_06 As String = "01.06"
    Public Const conFiveRxVersion_1_07 As String = "01.07"
    Public Const conFiveRxVersion_1_08 As String = "01.08"
    Public Const conFiveRxVersion_1_10 As String = "01.10"

    ''' <summary>
    ''' Zero-padded PZN formats: 1.06 and 1.07 pad to seven digits and 1.08 to eight, so 12345
    ''' becomes "0012345" or "00012345".
    ''' </summary>
    Public Const conFormatPZN_1_06 As String = "0000000"
    Public Const conFormatPZN_1_07 As String = "0000000"
    Public Const conFormatPZN_1_08 As String = "00000000"

    Private Const conApplTermDat As Date = #10/15/2010#

    ''' <summary>
    ''' Shared login and software data, replaced as a whole by SetLoginDataAndSoftwareInfo and read
    ''' by SetLoginDataInDoc, so AppInit must run before any document is stamped.
    ''' </summary>
    Friend g_CLogin As New clsFiveRxLogin

    ''' <summary>
    ''' Built lazily by SetProxy and then reused, so a credential prompt appears only on the first
    ''' proxied call.
    ''' </summary>
    Friend g_Proxy As System.Net.IWebProxy = Nothing
    Friend g_NetCred As System.Net.ICredentials = Nothing

    Public Const conFiveRxStartDate_1_06 As Date = #1/1/2010#
    Public Const conFiveRxStartDate_1_07 As Date = #8/1/2012#
    Public Const conFiveRxStartDate_1_08 As Date = #1/1/2013#

    ''' <summary>
    ''' Default is 1.10
    ''' </summary>
    ''' <param name="dtmForDate"></param>
    ''' <returns></returns>
    Public Function GetFiveRxVersion(Optional dtmForDate? As Date = Nothing) As String
        ' A missing date means today; the thresholds are then checked from newest to oldest and
        ' the first one reached wins.
        If dtmForDate Is Nothing Then dtmForDate = Date.Today
        If dtmForDate >= Convert.ToDateTime("2022-06-01") Then
            Return conFiveRxVersion_1_10
        End If
        If dtmForDate >= conFiveRxStartDate_1_08 Then
            Return conFiveRxVersion_1_08
        End If
        If dtmForDate >= conFiveRxStartDate_1_07 Then
            Return conFiveRxVersion_1_07
        End If
        ' Any date before the 1.07 start falls through to 1.06, including dates before the 1.06
        ' start constant.
        Return conFiveRxVersion_1_06
    End Function

    Public Sub AppInit()
        Try
            SetLoginDataAndSoftwareInfo()

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
        End Try
    End Sub

    Public Sub LoadConfigDialog()
        ' If the active config is missing this is empty, and the first CopyFile below then throws
        ' into the catch.
        Dim strCurConfigFullPath As String = GetApplConfigFullPath()
        Try
            Dim dlgOpenFile As New OpenFileDialog()
            dlgOpenFile.Filter = "config files (*.config)|*.config|All files (*.*)|*.*"
            If dlgOpenFile.ShowDialog() = DialogResult.OK Then
                ' Overwriting the active file with itself would leave nothing to restore, so that
                ' choice is rejected.
                If strCurConfigFullPath.Equals(dlgOpenFile.FileName, StringComparison.OrdinalIgnoreCase) Then
                    MsgBox("Sie haben die aktuell aktive .config-Datei ausgewählt!" & vbCrLf &
                           "Bitte wählen Sie eine andere Datei aus!")
                    Return
                End If
                ' Backs up the active config to the temp folder under its own file name,
                ' overwriting any earlier backup, before the chosen file replaces it.
                My.Computer.FileSystem.CopyFile(strCurConfigFullPath, Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, Path.GetFileName(strCurConfigFullPath)), True)
                My.Computer.FileSystem.CopyFile(dlgOpenFile.FileName, strCurConfigFullPath, True)
                MsgBox("Es erfolgt nun ein Neustart des Programms, um die neuen Einstellungen zu Übernehmen.")
                ' My.Settings is only read at startup, so a restart is needed before the copied
                ' values take effect.
                Application.Restart()
            End If
        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
        End Try
    End Sub

    Public Sub SaveConfigAsDialog()
        Dim strCurConfigFullPath As String = GetApplConfigFullPath()
        Try
            Dim dlgSaveFile As New SaveFileDialog()
            dlgSaveFile.Filter = "config files (*.config)|*.config|All files (*.*)|*.*"
            dlgSaveFile.DefaultExt = ".config"
            dlgSaveFile.FileName = Path.GetFileName(strCurConfigFullPath)

            If dlgSaveFile.ShowDialog() = DialogResult.OK Then
                ' Exporting is a plain copy of the active file, so the active file itself is
                ' refused as the target.
                If strCurConfigFullPath.Equals(dlgSaveFile.FileName, StringComparison.OrdinalIgnoreCase) Then
                    MsgBox("Sie haben die aktuell aktive .config-Datei ausgewählt!" & vbCrLf &
                           "Bitte wählen Sie einen anderen Speicherort für die Datei aus!")
                    Return
                End If
                My.Computer.FileSystem.CopyFile(strCurConfigFullPath, dlgSaveFile.FileName, True)
            End If
        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
        End Try
    End Sub

    Public Sub LoadAutoConfigByRegistry()
        Dim strSBDatFullPath As String = String.Empty
        Dim strFiveRxToSendFolderFullPath As String = String.Empty
        Dim dlgOpenFile As New OpenFileDialog
        Dim dlgRes As DialogResult

        Try
            ' The registry is tried first; the file dialog is only a fallback when no existing
            ' database path is registered.
            strSBDatFullPath = GetSBDatFullPathFromRegistry()
            If strSBDatFullPath.Length = 0 Then
                dlgOpenFile.CheckFileExists = True
                dlgOpenFile.CheckPathExists = True
                dlgOpenFile.DefaultExt = ".mdb"
                dlgOpenFile.FileName = "SBDat2k.mdb"

                dlgRes = dlgOpenFile.ShowDialog
                If dlgRes = DialogResult.OK Then
                    strSBDatFullPath = dlgOpenFile.FileName
                Else
                    strSBDatFullPath = String.Empty
                End If

            End If
            ' The ToSend folder sits in an eRezTrans\ToSend subfolder beside the database: a
            ' database in folder D gives D\eRezTrans\ToSend\, which is created if it does not
            ' exist.
            If strSBDatFullPath.Length > 0 And IO.File.Exists(strSBDatFullPath) Then
                strFiveRxToSendFolderFullPath = Path.Combine(Directory.GetParent(strSBDatFullPath).FullName, "eRezTrans\ToSend\")
                If Not Directory.Exists(strFiveRxToSendFolderFullPath) Then
                    Directory.CreateDirectory(strFiveRxToSendFolderFullPath)
                End If

                ' Only the form fields are filled here; nothing is saved until
                ' SaveCurConfigFromForm runs.
                My.Forms.Form1.txtSetSBDatFullPath.Text = strSBDatFullPath
                My.Forms.Form1.txtSetFiveRxToSendFolderFullPath.Text = strFiveRxToSendFolderFullPath
            Else
                ' Reached when the dialog was cancelled or the chosen file does not exist.
                MsgBox("Die Einstellung der Konfiguration hat wurde noch nicht zuverlässig fertig gestellt.!")
            End If

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
        End Try
    End Sub

    Public Sub LoadCurConfigToForm()
        Try
            With My.Forms.Form1
                ' Values are trimmed so that stray whitespace in the config does not show up in
                ' the form.
                .txtSetSBDatFullPath.Text = My.Settings.SBDatFullPath.Trim
                .txtSetFiveRxToSendFolderFullPath.Text = My.Settings.FiveRxToSendFolderFullPath.Trim
                .txtSetWebServiceAdress.Text = My.Settings.WebServiceAdress.Trim
                .txtSetrzKdNr.Text = My.Settings.rzKdNr.Trim
                .txtSetapoIk.Text = My.Settings.apoIk.Trim
                .txtSetpw.Text = My.Settings.pw.Trim
            End With

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
        End Try
    End Sub

    Public Sub SaveCurConfigFromForm()
        Dim xmlCfg As New XmlDocument
        Try
            ' The config is loaded once and every value is written into this same document, so the
            ' file is saved only once below.
            GetApplConfigAsXMLDoc(xmlCfg)
            With My.Forms.Form1

                Call SetConfigValue("SBDatFullPath", .txtSetSBDatFullPath.Text.Trim, xmlCfg, blnSaveToFile:=False)
                Call SetConfigValue("FiveRxToSendFolderFullPath", .txtSetFiveRxToSendFolderFullPath.Text.Trim, xmlCfg, blnSaveToFile:=False)
                ' The ToSend folder is created right away from the untrimmed text so later writes
                ' to it do not fail.
                If Not Directory.Exists(.txtSetFiveRxToSendFolderFullPath.Text) Then
                    Directory.CreateDirectory(.txtSetFiveRxToSendFolderFullPath.Text)
                End If
                Call SetConfigValue("WebServiceAdress", .txtSetWebServiceAdress.Text.Trim, xmlCfg, blnSaveToFile:=False)
                Call SetConfigValue("rzKdNr", .txtSetrzKdNr.Text.Trim, xmlCfg, blnSaveToFile:=False)
                Call SetConfigValue("apoIk", .txtSetapoIk.Text.Trim, xmlCfg, blnSaveToFile:=False)
                Call SetConfigValue("pw", .txtSetpw.Text.Trim, xmlCfg, blnSaveToFile:=False)

                xmlCfg.Save(GetApplConfigFullPath())
                ' Clears the form's unsaved-changes flag only after the save has succeeded; a
                ' failing save jumps to the catch with the flag still set.
                .ConfigChanged = False
            End With
            If MsgBox("Die Anwendung muss nun zur Übernahme der neuen Einstellungen neu gestartet werden!" & vbCrLf &
                      "Jetzt Progamm neu starten?",
                      MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
                Application.Restart()
            End If

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))

        End Try
    End Sub

    ''' <summary>
    ''' Writes one setting straight into the config XML, because the settings live under
    ''' applicationSettings, which My.Settings exposes only read-only. Returns False after showing
    ''' the error.
    ''' </summary>
    Public Function SetConfigValue(ByVal strSetName As String, ByVal strValue As String, Optional ByRef xmlCfg As XmlDocument = Nothing, Optional blnSaveToFile As Boolean = True) As Boolean

        Dim xmlnodValue As XmlNode
        Dim strXMLLookupFilter As String = String.Empty


        Try
            ' When the caller passes Nothing, a fresh document is loaded and, since the parameter
            ' is ByRef, handed back to the caller.
            If xmlCfg Is Nothing Then
                xmlCfg = New XmlDocument
                GetApplConfigAsXMLDoc(xmlCfg)
            End If
            ' The setting name is spliced into the XPath inside double quotes, so a name
            ' containing a double quote breaks the expression.
            strXMLLookupFilter = "applicationSettings/eRezTrans.My.MySettings/setting[@name=""" & strSetName & """]/value"
            xmlnodValue = xmlCfg.DocumentElement.SelectSingleNode(strXMLLookupFilter)
            ' An unknown setting name makes SelectSingleNode return Nothing; this line then throws
            ' and the function returns False.
            xmlnodValue.InnerText = strValue

            ' Callers batching several values pass False and save the document themselves.
            If blnSaveToFile Then xmlCfg.Save(GetApplConfigFullPath())

            Return True

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
            Return False
        End Try

    End Function


    Public Function GetApplConfigFullPath() As String
        Dim strCurConfigFullPath As String = String.Empty

        Try
            ' The config path is the executable path plus ".config", for example app.exe gives
            ' app.exe.config.
            strCurConfigFullPath = String.Concat(Application.ExecutablePath, ".config")
            If File.Exists(strCurConfigFullPath) Then
                Return strCurConfigFullPath
            End If

            MsgBox("Die Config-Datei ist nicht verfügbar!")
            ' Callers get an empty path after the message; loading or copying with it then fails
            ' in their own catch blocks.
            Return String.Empty

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
            Return String.Empty

        End Try
    End Function

    Public Sub GetApplConfigAsXMLDoc(ByRef xmlCfg As XmlDocument)
        Dim strCurConfigFullPath As String = String.Empty

        Try

            strCurConfigFullPath = GetApplConfigFullPath()
            ' On failure the error is only shown, and the caller keeps an unloaded document whose
            ' DocumentElement is Nothing.
            xmlCfg.Load(strCurConfigFullPath)

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))

        End Try
    End Sub

    Public Function GetSBDatFullPathFromRegistry() As String
        Dim SubKey As RegistryKey = Nothing
        Dim strCurDBFile As String = String.Empty

        Try
            ' Read-only access to the machine-wide key; the per-user key is only consulted when
            ' reading the value here throws.
            SubKey = Registry.LocalMachine.OpenSubKey("Software\IXLARO\SteriBase", False)
            If SubKey IsNot Nothing Then
                Try
                    ' A missing value makes GetValue return Nothing, so ToString throws and
                    ' control moves to the per-user fallback.
                    strCurDBFile = SubKey.GetValue("CurDBFile").ToString
                Catch ex As Exception
                    ' The machine key is closed before the variable is reused, since the Finally
                    ' block only closes whichever key it holds last.
                    SubKey.Close()
                    SubKey = Registry.CurrentUser.OpenSubKey("Software\IXLARO\SteriBase", False)
                    ' If the per-user key is missing too, SubKey is Nothing and this throws into
                    ' the outer catch, which returns an empty string.
                    strCurDBFile = SubKey.GetValue("CurDBFile").ToString

                End Try
                ' A registered path is accepted only if the file still exists; otherwise the
                ' result is empty, as when the key is absent.
                If Not File.Exists(strCurDBFile) Then strCurDBFile = String.Empty
            Else
                strCurDBFile = String.Empty
            End If
            Return strCurDBFile

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))

            Return String.Empty

        Finally
            If SubKey IsNot Nothing Then SubKey.Close()
        End Try
    End Function

    Friend Function CheckApplTermDat() As Boolean

        Dim dtmApplTestDat As Date = Now

        Dim intNum As Integer = 0
        Return True
    End Function

    Public Function SetLoginDataAndSoftwareInfo(Optional strWebServiceAdress As String = "", Optional strRzKdNr As String = "",
                                                Optional strApoIk As String = "", Optional strPw As String = "",
                                                Optional strAvsSw_herst As String = "", Optional strAvsSw_nm As String = "",
                                                Optional strAvsSw_vs As String = "") As Boolean
        Try
            ' A fresh object is built on every call, so no values from an earlier login survive.
            g_CLogin = New clsFiveRxLogin

            ' An empty argument means "use the setting"; each login field follows the same rule.
            If strWebServiceAdress.Length = 0 Then strWebServiceAdress = My.Settings.WebServiceAdress
            g_CLogin.mWebServiceAdress = strWebServiceAdress
            If strRzKdNr.Length = 0 Then strRzKdNr = My.Settings.rzKdNr
            g_CLogin.mRzKdNr = strRzKdNr
            If strApoIk.Length = 0 Then strApoIk = My.Settings.apoIk
            g_CLogin.mApoIk = strApoIk
            If strPw.Length = 0 Then strPw = My.Settings.pw
            g_CLogin.mPw = strPw

            If strAvsSw_herst.Length = 0 Then
                strAvsSw_herst = My.Settings.AvsSw_herst
                clsToolsDiv.GetAlternativeValue(strAvsSw_herst, String.Empty, "IXLARO-Pharma", True)
            End If
            ' Software maker, name and version are used in the same way: an argument wins,
            ' otherwise the setting after GetAlternativeValue has been applied with the default
            ' passed next to it.
            g_CLogin.mAvsSw_hrst = strAvsSw_herst

            If strAvsSw_nm.Length = 0 Then
                strAvsSw_nm = My.Settings.AvsSw_nm
                clsToolsDiv.GetAlternativeValue(strAvsSw_nm, String.Empty, "SteriBase", True)
            End If
            g_CLogin.mAvsSw_nm = strAvsSw_nm

            If strAvsSw_vs.Length = 0 Then
                strAvsSw_vs = My.Settings.AvsSw_vs
                clsToolsDiv.GetAlternativeValue(strAvsSw_vs, String.Empty, "1", True)
            End If
            g_CLogin.mAvsSw_vs = strAvsSw_vs

            Return True

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
            Return False

        End Try

    End Function

    Public Function SetLoginDataInDoc(ByRef xmlDoc As XmlDocument) As Boolean

        Try
            ' The // search finds the first sendHeader anywhere in the document, however deeply it
            ' is nested.
            Dim xmlNodheader As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("//sendHeader")
            ' Every child path must exist. A missing one throws, leaving the fields written before
            ' it already changed, and the function returns False.
            xmlNodheader.SelectSingleNode("rzKdNr").InnerText = g_CLogin.mRzKdNr
            xmlNodheader.SelectSingleNode("apoIk").InnerText = g_CLogin.mApoIk
            xmlNodheader.SelectSingleNode("pw").InnerText = g_CLogin.mPw
            xmlNodheader.SelectSingleNode("avsSw/hrst").InnerText = g_CLogin.mAvsSw_hrst
            xmlNodheader.SelectSingleNode("avsSw/nm").InnerText = g_CLogin.mAvsSw_nm
            xmlNodheader.SelectSingleNode("avsSw/vs").InnerText = g_CLogin.mAvsSw_vs

            Return True

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The default timeout of 40000 ms is 40 seconds. The URL is always read from My.Settings, so
    ''' an address passed to SetLoginDataAndSoftwareInfo does not change it.
    ''' </summary>
    Friend Function SetWebServiceProperties(ByRef ws As FiverxLinkService, Optional ByVal intTimeOut_ms As Integer = 40000) As Boolean

        Try
            ws.Url = My.Settings.WebServiceAdress

            ws.Timeout = intTimeOut_ms

            If My.Settings.UseProxy Then
                ' The proxy is built only on first use and then shared by every later service
                ' object.
                If g_Proxy Is Nothing Then Call SetProxy()
                ws.Proxy = g_Proxy
            End If
            Return True

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
            Return False

        End Try

    End Function

    Friend Function SetProxy() As System.Net.IWebProxy
        Dim strProxyHost As String = String.Empty
        Dim intProxyPort As Integer = 0
        Dim strProxyUsrName As String = String.Empty
        Try
            If My.Settings.UseProxy Then
                strProxyHost = My.Settings.ProxyHost.Trim
                intProxyPort = My.Settings.ProxyPort
                strProxyUsrName = My.Settings.ProxyUsrName.Trim

                ' With no user name the system proxy is used and the configured host and port are
                ' ignored; otherwise an explicit proxy with credentials is created.
                If strProxyUsrName.Length = 0 Then
                    g_Proxy = System.Net.WebRequest.GetSystemWebProxy
                Else
                    g_Proxy = New System.Net.WebProxy(strProxyHost, intProxyPort)
                    Call SetProxyNetCredentials()
                    g_Proxy.Credentials = g_NetCred
                End If
            Else
                g_Proxy = Nothing
            End If

            ' Returns the cached proxy, or Nothing when the proxy is off.
            Return g_Proxy

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
            Return Nothing

        End Try

    End Function

    Friend Function SetProxyNetCredentials() As System.Net.ICredentials
        Dim strProxyUsrName As String = String.Empty
        Dim strProxyUsrPwd As String = String.Empty

        Try
            strProxyUsrName = My.Settings.ProxyUsrName.Trim
            strProxyUsrPwd = My.Settings.ProxyUsrPwd

            If strProxyUsrName.Length > 0 Then
                ' "$ask$" in either the user name or the password setting, in any letter case,
                ' means the login dialog is shown instead of using the stored value.
                If strProxyUsrName.ToLower = "$ask$" Or strProxyUsrPwd.ToLower = "$ask$" Then
                    Dim frmLogin As New LoginForm1

                    ' A real stored user name is filled into the dialog so that only the password
                    ' has to be typed.
                    If strProxyUsrName.ToLower <> "$ask$" Then
                        frmLogin.UsernameTextBox.Text = strProxyUsrName
                    End If
                    frmLogin.ShowDialog()
                    ' On cancel the values from the settings are kept, so the credential may hold
                    ' the literal placeholder.
                    If Not frmLogin.mCancel Then
                        strProxyUsrName = frmLogin.UsernameTextBox.Text
                        strProxyUsrPwd = frmLogin.PasswordTextBox.Text
                    End If
                    frmLogin.Close()
                End If
                g_NetCred = New System.Net.NetworkCredential(strProxyUsrName, strProxyUsrPwd)
            Else
                ' Without a user name no credentials are attached.
                g_NetCred = Nothing
            End If

            Return g_NetCred

        Catch ex As Exception
            MsgBox(String.Concat(ex.Message, vbCrLf, ex.StackTrace))
            Return Nothing

        End Try

    End Function

#Region "!REZ-TYP ENUMERATION!"

    ''' <summary>
    ''' Prescription type IDs as numbered in the comments: 1 and 2 are GKV types, the second marked
    ''' SprechBed, and 3 is PKV.
    ''' </summary>
    Public Enum RezTypEnum As Integer
        rezTypID_GKV = 1            'TypID = 1
        rezTypID_GKV_SprechBed = 2  'TypID = 2
        rezTypID_PKV = 3            'TypID = 3 
    End Enum

#End Region

End Module
