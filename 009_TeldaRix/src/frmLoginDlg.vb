Option Explicit On 
Option Infer On 
Option Strict On

Imports System.ComponentModel


''' <summary>
''' Formular, welches als Dialog zur Usereingabe (User, Kennwort) beim Login eingesetzt wird
''' </summary>
<ComClass()> _
Public Class frmLoginDlg

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' <para>SQL-Server - Adresse (string)</para>
    ''' <para>Die SQL-Server Adresse wird vom User in einem der Textfelder eingegeben und der Jet-Engine 
    ''' via connection-String übergeben. Serveradressen können auch Sub-Adressen enthalten, wie z.B. ...Server0\name.</para>
    ''' </summary>
    Public Property ServerAddress As String = ""

    ''' <summary>
    ''' <para>Trusted-Connection - Flag (boolean)</para>
    ''' Via Trusted-Connection-Flag kann ohne User (Name und Kennwort) gearbeitet werden, und
    ''' statt dessen der Windows-User zur Authentifizierung als Datenbank-User verwendet werden. 
    ''' </summary>
    Public Property TrustedConnection As Boolean = False

    ''' <summary>
    ''' <para>User-Name (string)</para>
    ''' Datenbank-User-Name. Achtung! es ist zu unterscheiden, ob der Datenbank-User oder aber der Windows-User
    ''' als Datenbank-User in ein Formularfeld "gemapt" wird,  speziell beim Einsatz der Trusted-Connection. 
    ''' </summary>
    Public Property UsrName As String = ""

    ''' <summary>
    ''' <para>Datenbank-Kennwort. (string)</para>
    ''' Datenbank-Kennwort
    ''' </summary>
    Public Property PWD As String = ""


    ''' <summary>
    ''' <para>Logoff-Flag (boolean). True wird zurückgegeben, wenn der User auf LogOff gedrückt hat.</para>
    ''' Logoff-Flag (boolean). True wird zurückgegeben, wenn der User auf LogOff gedrückt hat.
    ''' </summary>
    Public ReadOnly Property DoLogOff As Boolean = False

    ''' <summary>
    ''' Name des Input-Controls, welches beim initialisieren des Dialogs den Focus erhalten soll.
    ''' </summary>
    Public Property ControlNameInitFocus As String = ""


    '-----------------------------------------------------------------------
    '   Data-Binds und UI-Anpassungen
    '-----------------------------------------------------------------------
    ''' <summary>
    ''' DataBindings für die UI-Input-Controls rausetzen
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Controls mit entsprechenden "Properties" laden
        ctlServerAddress.DataBindings.Add("Text", Me, "ServerAddress")
        ' The bindings are added before MyBase.OnLoad, so Load handlers already see the property
        ' values in the controls. These properties raise no change events, so later changes in
        ' code do not reach the controls.
        ctlUsrName.DataBindings.Add("Text", Me, "UsrName")
        ctlPWD.DataBindings.Add("Text", Me, "PWD")
        ctlTrustedConnection.DataBindings.Add("Checked", Me, "TrustedConnection")

        ' Originale procedure aufrufen...
        MyBase.OnLoad(e)
    End Sub


    '-----------------------------------------------------------------------
    '   Dialog Handler
    '-----------------------------------------------------------------------
    ''' <summary>
    ''' Abmelden
    ''' </summary>
    Private Sub btnLogOff_Click(sender As Object, e As EventArgs) Handles btnLogOff.Click
        ' DoLogOff is ReadOnly, so only its backing field can be set. User name and password get
        ' the "$LOGOFF$" marker, so callers must check DoLogOff before using them as credentials.
        _DoLogOff = True
        _UsrName = "$LOGOFF$"
        _PWD = "$LOGOFF$"
        _TrustedConnection = False
        ' The designer gives this button DialogResult Cancel. Setting the form's result here turns
        ' the close into OK, so callers reading OK must still check DoLogOff.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' SQL-Server-Instances listen
    ''' </summary>
    Private Sub btnListSQLSrvInstances_Click(sender As Object, e As EventArgs) Handles btnListSQLSrvInstances.Click
        Dim sqlSrvInstances As DataTable = Nothing

        ' wait Cursor einschalten
        Me.Cursor = Cursors.WaitCursor

        ' Instanzen listen
        Dim objDataSQLTool As New clsDataSQLTools
        sqlSrvInstances = objDataSQLTool.GetSQLSrvInstancesTbl()
        Me.Cursor = Cursors.Default

        If sqlSrvInstances.Rows.Count > 0 Then
            For Each objRow As DataRow In sqlSrvInstances.Rows
                ' The first two columns are joined as "server\instance". Each click appends to the
                ' list and never clears it.
                ctlServerAddress.Items.Add(objRow.Item(0).ToString() & "\" & objRow.Item(1).ToString())
            Next objRow

            ' With exactly one instance found, it is preselected. The list is always dropped open
            ' so the user can confirm or choose.
            If sqlSrvInstances.Rows.Count = 1 Then
                ctlServerAddress.SelectedIndex = 0
            End If
            ctlServerAddress.DroppedDown = True
        Else
            MsgBox("Die Automatische Suche konnte zunächst keine SQL-Server-Instanzen detektieren." & vbCrLf &
                   "Bitte führen Sie die Suche ggf. erneut aus bzw. geben Sie den SQL-Server manuell an (z.B. MyServerName\SQLEXPRESS)" & vbCrLf & vbCrLf &
                   "(SQL-Server im Netzwerk werden ggf. nicht zuverlässig detektiert, wenn diese nicht auf dem Standard-Port erreichbar sind.)")
            ' When nothing is found, the text falls back to "localhost"; the binding carries it
            ' into ServerAddress.
            ctlServerAddress.Text = "localhost"
        End If

    End Sub

    ''' <summary>
    ''' Action nach Ändern der Trusted-Connection-Einstellung
    ''' </summary>
    Private Sub ctlTrustedConnection_CheckStateChanged(sender As Object, e As EventArgs) Handles ctlTrustedConnection.CheckStateChanged
        ' Only Checked fills in the Windows user. Unchecked and Indeterminate just focus the name
        ' field and leave its text unchanged.
        If ctlTrustedConnection.CheckState = CheckState.Checked Then
            ' Trusted-Connection - Handling
            '------------------------------
            Me.UsrName = clsEnvironmet.GetUserName()

            ' Trusted - Connection, Input hinterlegen...
            ctlUsrName.Text = Me.UsrName
        Else
            ' ctlUsrName.Text is set directly because setting UsrName does not update the bound
            ' control.
            ctlUsrName.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Dialog anzeigen
    ''' </summary>
    Private Sub frmLoginDlg_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' With an empty name, the default focus stays.
            If Not String.IsNullOrEmpty(_ControlNameInitFocus) Then
                Dim ctrl As System.Windows.Forms.Control = Nothing

                ctrl = clsWinFrm.FindControlOnContainerControl(Me, _ControlNameInitFocus, True)
                If ctrl IsNot Nothing Then
                    If ctrl.CanSelect Then
                        ctrl.Select()
                    End If
                End If
            End If
        Catch ex As System.Exception
            ' A failed lookup is shown as a message and does not stop the dialog from opening.
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

    Private Sub ctlPWD_ShowCapsLockIndicator(sender As Object, e As EventArgs) Handles ctlPWD.Enter, ctlPWD.KeyDown
        ' Runs only on Enter and KeyDown of the password field, so toggling Caps Lock elsewhere
        ' shows up only after returning here.
        lblCapsLockIndicator.Visible = Control.IsKeyLocked(Keys.CapsLock)
    End Sub
End Class
