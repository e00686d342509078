Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Data.Common
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data.SqlClient

''' <summary>
''' Only instance members of this class reach COM clients, because COM interop does not expose
''' Shared members. Each Shared routine therefore has an instance wrapper with a *COM name. The
''' Shared overloads are marked ComVisible(False), and the wrappers give every entry point a unique,
''' non-overloaded name.
''' </summary>
<ComClass(),
 System.Runtime.InteropServices.ComVisible(True)> Public Class clsToolsDiv


#Region "Constructor"
    ''' <summary>
    ''' COM clients can only create the class through a public parameterless constructor, so this
    ''' constructor must stay even though it does nothing.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region


#Region "GetPwdFromDialog"

    ''' <summary>
    ''' Ruft ein einfaches Formular auf, welches die Möglichkeit bietet, die Eingabe eines Passwortes vorzunehmen.
    ''' Der Text der Dialog-Titelzeile kann über <strong>strDlgCaption</strong> festgelegt werden.
    ''' Nach dem Ende des Dialog wird im Rückgabeparameter <strong>intDlgResult</strong>
    ''' über die Form-Property "form.DialogResult" zurückgegeben, ob es sich um Ok- oder Cancel-Status handelt
    ''' wird automatisch geprüft.<para/>
    ''' Im Erfolgsfall wird (nach Klicken des OK-Buttons) der Text der eingegebenen Zeicheneing als String zurückgegeben.<para/>
    ''' <example>Beispiel<code src="strPwd =strPwdDialogValue = GetPwdFromDialog("Kennw.eingabe", intDlgResult)"/></example>
    ''' </summary>
    ''' <param name="strDlgCaption">Text der Dialog-Titelzeile, welcher angezeigt wird.<br/>
    ''' Default ist "Passwort-Eingabe".</param>
    ''' <param name="intDlgResult">[OUT] Gibt das Ergebnis der Dialogs durch den Benutzer (Nothing, OK, Cancel) an.<br/>
    ''' Default is Nothing.</param>
    ''' <returns>String: Eingabewert der Passwort-Dialogs als String.</returns>
    ''' <datecreated>18.09.1993, 16:30</datecreated>
    ''' <history>
    '''  tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    <System.Runtime.InteropServices.ComVisible(True),
        System.Diagnostics.DebuggerStepThrough()>
    Public Function GetPwdFromDialog(Optional ByVal strDlgCaption As String = "Passwort-Eingabe",
                                     Optional ByRef intDlgResult As clsEnums.DialogResultEnum = clsEnums.DialogResultEnum.None) As String
        Dim strPwd As String

        Try
            Dim F As New frmPwdDlg
            F.lblDlgCaption.Text = strDlgCaption
            F.FormBorderStyle = FormBorderStyle.FixedDialog
            F.MinimizeBox = False
            F.MaximizeBox = False
            F.ShowDialog()
            ' The CType between the two enums maps by numeric value. The DialogResult numbers
            ' therefore decide which clsEnums member the caller sees.
            intDlgResult = CType(F.DialogResult, clsEnums.DialogResultEnum)

            If intDlgResult = clsEnums.DialogResultEnum.OK Then
                strPwd = F.txtPwd.Text
            Else
                ' A cancelled dialog returns "", the same as an empty password. Only intDlgResult
                ' tells the two apart.
                strPwd = ""
            End If
            F.Dispose()
            F = Nothing
            Return strPwd

        Catch ex As Exception
            ' Errors are shown and answered with "". If the failure happens before the dialog
            ' closes, intDlgResult keeps the value the caller passed in.
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return ""
        End Try
    End Function

#End Region


#Region "GetValueFromDialog"

#Region "GetValueFromDialog by Table"
    ''' <summary>
    ''' Ruft ein Dialogformular auf, welches die Daten der übergebenen Datentabelle in einem Datagrid anzeigt.<para/>
    ''' In <strong>strDialogInfoText</strong> kann ein Info-Text mitgegeben werden, der im Dialog angezeigt wird.<para/>
    ''' In <strong>strWindowTitle</strong> wird der Text der Dialog-Titelzeile festgelegt.<para/>
    ''' Der Index der Spalte, in welcher der zurückzugebende Wert liegt, wird in <strong>strRetValColIdxOrName</strong> übergeben.
    ''' Dies kann auch als Listenindex der Spalte oder als Spaltenname angegeben werden.<para/>
    ''' <strong>objDftVal</strong> enthält den Wert, der in der Liste als Default-Eintrag vormarkiert ist.<para/>
    ''' Über <strong>strInvisibleColList</strong> können bestimmte Spalten in der Übergabetabelle vom Anzeigen in der Tabelle ausgeschlossen werden.<br/>
    ''' Wird als Element der Wert "0" übergeben, werden alle Spalten angezeigt.<br/>
    ''' Werden hier z.B. mehrere Spaltenname per Komma getrennt übergeben, werden diese Spalten nicht angezeigt.<br/>
    ''' Die Angabe der auszublendenden Spalten erfolgt analog zur Angabe der zurückzugebenden Spalte über Index oder Namen.<para/>
    ''' <strong>blnMultiSelect</strong> legt fest, ob ein oder mehrere Einträge in der Liste ausgewählt werden können.<para/>
    ''' In <strong>objRetValOnCancel</strong> wird der Variablenwert angngeben, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der value "Nothing".<para/>
    ''' In <strong>strDftSort</strong> kann für die Anzeigereihenfolge der Liste einen Sortierstring (analog SQL Sort) angegeben werden.<para/>
    ''' In <strong>intShowFormMode</strong> wird der Code für den Anzeigemodus der Dialog-Box übergeben.<br/>
    ''' 0 = Dialog wird modal angezeigt, 1 = Dialog wird non-modal Topmost angezeigt und 2 = Dialog wird non-modal angezeigt.<para/>
    ''' Im Rückgabeparameter <strong>blnRet_DialogCancelled</strong> wird zurückgemeldet, ob der Dialog durch den Benutzer abgebrochen wurde.<para/>
    ''' In <strong>intExHandlingMode</strong> wird der Code für die interne Fehlerbehandlung übergeben.<br/>
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled inside this method.<para/>
    ''' <strong>intAutoSizeRowsMode</strong> (von [Notset] bis Row-Header) legt fest, ob die Anzeigehöhe der Zeilen automatisch angepasst wird.<para/>
    ''' <strong>ACHTUNG:</strong> Das Setzen auf die Optionen "ColumnHeadersHeight", "AllCells(Header)" und "DisplayedCells(Header)"
    ''' führt zu einer stark reduzierten Geschwindigkeit beim Dialogaufuf bzw. Scrollen.
    ''' Liegen mehr als 1.000 Zeilen in der Datatable vor, sollte "Notset" oder "DisplayedCells" verwendet werden, da hier die Geschwindigkeit erhalten bleibt
    ''' und das Ergebniss keine Auswirkungen hat.<para/>
    ''' </summary>
    ''' <param name="dt">Datatable mit den anzuzeigen Daten.</param>
    ''' <param name="strDialogInfoText">Info-Text, welcher im Dialog über den Einträgen angezeigt wird.<br/>
    ''' Default ist der leere String "".</param>
    ''' <param name="strWindowTitle">Dialog-Titelzeilentext.<br/>
    ''' Default ist "Eintrag auswählen...".</param>
    ''' <param name="strRetValColIdxOrName">Spalten-Index ("0", "1", ...) oder Name ("ID", "Eintrag", ...) welcher den zurückzugebenden Wert enthält.<br/>
    ''' Default ist das erste Feld der Tabelle "0".</param>
    ''' <param name="objDftVal">Der Wert des Datenfeldes, welches in der Auswahl vormarkiert werden soll.</param>
    ''' <param name="strInvisibleColList">Index- und/oder Namensliste von auszublendner Spalten.<br/>
    ''' Default ist "0" für kein Feld.</param>
    ''' <param name="blnMultiSelect">Ja/Nein-Option, ob Mehrfachauswahl möglich sein soll.<br/>
    ''' Default ist Einfachauswahl "False".</param>
    ''' <param name="objRetValOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der Wert Nothing.</param>
    ''' <param name="strDftSort">SQL-Sortierstring (EBNF: intName  [ASC|DESC]  [, ...]).<br/>
    ''' Default ist "" (keine Sortierung möglich oder durch Datasource bereits sortiert). </param>
    ''' <param name="intShowFormMode">0 = Dlg modal, 1 = Dlg non-modal + top, 2 = Dlg non-modal nicht top.<br/>
    ''' Default (0) ist Dialog modal.</param>
    ''' <param name="blnRet_DialogCancelled">[OUT] Gibt zurück ob der Dialog durch den Benutzer abgebrochen wurde.<br/>
    ''' Default is False.  </param>
    ''' <param name="intExHandlingMode">Error Handling Mode [Default=Show Error and Rethrow to Caller]: 
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled by the this method itselve (recommended).</param>
    ''' <param name="intAutoSizeRowsMode">Gibt an, ob und wie die Anzeigehöhe der Zeilen automatisch angepasst wird. Default="None".
    ''' Die Option "Row-Header" wird wegen Überschreiben Standard-Handler i.d.R. auf None gesetzt.</param>
    ''' <returns>Object: Wert, welcher in der Auswahlliste ausgewählt wurde.</returns>
    ''' <seealso>Class clsToolsDiv.vb - siehe auch im Form Designer: frmGetValueFromDialog.aspx</seealso>
    ''' <datecreated>01.04.2018, 02:03</datecreated>
    ''' <version>EB 4.0</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function GetValueFromDialog(ByVal dt As DataTable,
                                               Optional ByVal strDialogInfoText As String = "Bitte einen Eintrag aus der Liste auswählen.",
                                               Optional ByVal strWindowTitle As String = "Eintrag auswählen...",
                                               Optional ByVal strRetValColIdxOrName As String = "0",
                                               Optional ByVal objDftVal As Object = Nothing,
                                               Optional ByVal strInvisibleColList As String = "0",
                                               Optional ByVal blnMultiSelect As Boolean = False,
                                               Optional ByVal objRetValOnCancel As Object = Nothing,
                                               Optional ByVal strDftSort As String = "",
                                               Optional ByVal intShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.showDialog,
                                               Optional ByRef blnRet_DialogCancelled As Boolean = False,
                                               Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow,
                                               Optional ByVal intAutoSizeRowsMode As clsDataGrid.DataGridViewAutoSizeRowsModeEnum = clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None
                                                  ) As Object
        Try
            Dim objRetVal As Object
            Dim F As New frmGetValueFromDialog

            If dt Is Nothing Then
                Throw New Exception("Die übergebene DataTable ist NOTHING")
            Else
                ' IIf evaluates both branches, and strWindowTitle.Length throws for Nothing. That
                ' exception ends in the Catch. An empty title is replaced by the default text.
                F.WindowTitle = CType(IIf(strWindowTitle.Length > 0, strWindowTitle, "Eintrag auswählen..."), String)
                F.DialogInfoText = strDialogInfoText
                F.MultiSelect = blnMultiSelect
                F.AutoSizeRowsMode = intAutoSizeRowsMode
                F.InvisibleColList = strInvisibleColList
                F.RetValColIdxOrName = strRetValColIdxOrName
                F.RetValOnCancel = objRetValOnCancel
                F.DftVal = objDftVal
                F.DftSort = strDftSort
                F.CreateValueListMode = frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum.DataTableGiven
                F.SetDataByDataTable(dt)
                F.ShowFormMode = intShowFormMode
                F.ShowForm()
                ' Only a modal dialog has a result when ShowForm returns. In the other modes,
                ' blnRet_DialogCancelled is left unchanged and the caller gets the form's window
                ' handle (an IntPtr in an Object) instead of a value.
                If intShowFormMode = clsEnums.ShowFormMode.showDialog Then
                    ' The selection is used only on OK. Every other DialogResult, including
                    ' closing the window, counts as cancelled.
                    If F.DialogResult = Windows.Forms.DialogResult.OK Then
                        blnRet_DialogCancelled = False
                        objRetVal = F.RetVal
                    Else
                        blnRet_DialogCancelled = True
                        objRetVal = objRetValOnCancel
                    End If
                    Return objRetVal
                Else
                    '... if Dlg was opend in nonModal-Mode ...
                    ' no values to Return - to Return the DlgFormHandle for processing in the calling method
                    Return F.Handle
                End If
            End If
        Catch ex As Exception
            ' intExHandlingMode decides whether DisplayError passes the exception on. If it
            ' returns, the result is Nothing, not objRetValOnCancel, and blnRet_DialogCancelled is
            ' not set.
            clsErrHandler.DisplayError(ex, "", intExHandlingMode, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Ruft ein Dialogformular auf, welches die Daten der übergebenen Datentabelle in einem Datagrid anzeigt.<para/>
    ''' In <strong>strDialogInfoText</strong> kann ein Info-Text mitgegeben werden, der im Dialog angezeigt wird.<para/>
    ''' In <strong>strWindowTitle</strong> wird der Text der Dialog-Titelzeile festgelegt.<para/>
    ''' Der Index der Spalte, in welcher der zurückzugebende Wert liegt, wird in <strong>strRetValColIdxOrName</strong> übergeben.
    ''' Dies kann auch als Listenindex der Spalte oder als Spaltenname angegeben werden.<para/>
    ''' <strong>objDftVal</strong> enthält den Wert, der in der Liste als Default-Eintrag vormarkiert ist.<para/>
    ''' Über <strong>strInvisibleColList</strong> können bestimmte Spalten in der Übergabetabelle vom Anzeigen in der Tabelle ausgeschlossen werden.<br/>
    ''' Wird als Element der Wert "0" übergeben, werden alle Spalten angezeigt.<br/>
    ''' Werden hier z.B. mehrere Spaltenname per Komma getrennt übergeben, werden diese Spalten nicht angezeigt.<br/>
    ''' Die Angabe der auszublendenden Spalten erfolgt analog zur Angabe der zurückzugebenden Spalte über Index oder Namen.<para/>
    ''' <strong>blnMultiSelect</strong> legt fest, ob ein oder mehrere Einträge in der Liste ausgewählt werden können.<para/>
    ''' In <strong>objRetValOnCancel</strong> wird der Variablenwert angngeben, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der value "Nothing".<para/>
    ''' In <strong>intShowFormMode</strong> wird der Code für den Anzeigemodus der Dialog-Box übergeben.<br/>
    ''' 0 = Dialog wird modal angezeigt, 1 = Dialog wird non-modal Topmost angezeigt und 2 = Dialog wird non-modal angezeigt.<para/>
    ''' Im Rückgabeparameter <strong>blnRet_DialogCancelled</strong> wird zurückgemeldet, ob der Dialog durch den Benutzer abgebrochen wurde.<para/>
    ''' In <strong>intExHandlingMode</strong> wird der Code für die interne Fehlerbehandlung übergeben.<br/>
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled inside this method.<para/>
    ''' <strong>intAutoSizeRowsMode</strong> (von [Notset] bis Row-Header) legt fest, ob die Anzeigehöhe der Zeilen automatisch angepasst wird.<para/>
    ''' <strong>ACHTUNG:</strong> Das Setzen auf die Optionen "ColumnHeadersHeight", "AllCells(Header)" und "DisplayedCells(Header)"
    ''' führt zu einer stark reduzierten Geschwindigkeit beim Dialogaufuf bzw. Scrollen.
    ''' Liegen mehr als 1.000 Zeilen in der Datatable vor, sollte "Notset" oder "DisplayedCells" verwendet werden, da hier die Geschwindigkeit erhalten bleibt
    ''' und das Ergebniss keine Auswirkungen hat.<para/>
    ''' </summary>
    ''' <param name="dt">Datatable mit den anzuzeigen Daten.</param>
    ''' <param name="strDialogInfoText">Info-Text, welcher im Dialog über den Einträgen angezeigt wird.<br/>
    ''' Default ist der leere String "".</param>
    ''' <param name="strWindowTitle">Dialog-Titelzeilentext.<br/>
    ''' Default ist "Eintrag auswählen...".</param>
    ''' <param name="strRetValColIdxOrName">Spalten-Index ("0", "1", ...) oder Name ("ID", "Eintrag", ...) welcher den zurückzugebenden Wert enthält.<br/>
    ''' Default ist das erste Feld der Tabelle "0".</param>
    ''' <param name="objDftVal">Der Wert des Datenfeldes, welches in der Auswahl vormarkiert werden soll.</param>
    ''' <param name="strInvisibleColList">Index- und/oder Namensliste von auszublendner Spalten.<br/>
    ''' Default ist "0" für kein Feld.</param>
    ''' <param name="blnMultiSelect">Ja/Nein-Option, ob Mehrfachauswahl möglich sein soll.<br/>
    ''' Default ist Einfachauswahl "False".</param>
    ''' <param name="objRetValOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der Wert Nothing.</param>
    ''' <param name="strDftSort">SQL-Sortierstring (EBNF: intName  [ASC|DESC]  [, ...]).<br/>
    ''' Default ist "" (keine Sortierung möglich oder durch Datasource bereits sortiert). </param>
    ''' <param name="intShowFormMode">0 = Dlg modal, 1 = Dlg non-modal + top, 2 = Dlg non-modal nicht top.<br/>
    ''' Default (0) ist Dialog modal.</param>
    ''' <param name="blnRet_DialogCancelled">[OUT] Gibt zurück ob der Dialog durch den Benutzer abgebrochen wurde.<br/>
    ''' Default is False.  </param>
    ''' <param name="intExHandlingMode">Error Handling Mode [Default=Show Error and Rethrow to Caller]: 
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled by the this method itselve (recommended).</param>
    ''' <param name="intAutoSizeRowsMode">Gibt an, ob und wie die Anzeigehöhe der Zeilen automatisch angepasst wird. Default="None".
    ''' Die Option "Row-Header" wird wegen Überschreiben Standard-Handler i.d.R. auf None gesetzt.</param>
    ''' <returns>Object: Wert, welcher in der Auswahlliste ausgewählt wurde.</returns>
    ''' <seealso>Class clsToolsDiv.vb - Shared Function GetValueFromDialog(ByVal dt As DataTable</seealso>
    ''' <datecreated>23.11.2018, 17:33</datecreated>
    ''' <version>EB 4.7</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <remarks></remarks>
    <ComVisible(True)>
    Public Function GetValueFromDialog_ByDataTableCOM(ByVal dt As DataTable,
                                   Optional ByVal strDialogInfoText As String = "Bitte einen Eintrag aus der Liste auswählen.",
                                   Optional ByVal strWindowTitle As String = "Eintrag auswählen...",
                                   Optional ByVal strRetValColIdxOrName As String = "0",
                                   Optional ByVal objDftVal As Object = Nothing,
                                   Optional ByVal strInvisibleColList As String = "0",
                                   Optional ByVal blnMultiSelect As Boolean = False,
                                   Optional ByVal objRetValOnCancel As Object = Nothing,
                                   Optional ByVal strDftSort As String = "",
                                   Optional ByVal intShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.showDialog,
                                   Optional ByRef blnRet_DialogCancelled As Boolean = False,
                                   Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow,
                                   Optional ByVal intAutoSizeRowsMode As clsDataGrid.DataGridViewAutoSizeRowsModeEnum = clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None
                                     ) _
                                  As Object
        Dim objRet As Object
        ' blnRet_DialogCancelled is passed on ByRef, so the COM caller sees the value set by the
        ' Shared overload. The multi-select branch below depends on that flag.
        objRet = GetValueFromDialog(dt,
                                     strDialogInfoText,
                                     strWindowTitle,
                                     strRetValColIdxOrName,
                                     objDftVal,
                                     strInvisibleColList,
                                     blnMultiSelect,
                                     objRetValOnCancel,
                                     strDftSort,
                                     intShowFormMode,
                                     blnRet_DialogCancelled,
                                     intExHandlingMode,
                                     intAutoSizeRowsMode)
        If blnMultiSelect = False Then
            Return objRet
        Else
            'Convert List(Of Object) into Object Arr() - needed for Access interface
            If blnRet_DialogCancelled = False AndAlso TypeOf objRet Is Collections.Generic.List(Of Object) Then
                ' With multi-select, the modal result is a List(Of Object). It has to be cast back
                ' before ToArray, because the return type is Object.
                Return CType(objRet, Collections.Generic.List(Of Object)).ToArray
            ElseIf blnRet_DialogCancelled = False Then
                Return objRet
            Else
                Return objRetValOnCancel
            End If
        End If
    End Function
#End Region

#Region "GetValueFromDialog by SqlSelect"
    ''' <summary>
    ''' Ruft ein Dialogformular auf, welches die Daten der übergebenen Datentabelle in einem Datagrid anzeigt.<para/>
    ''' In <strong>strDialogInfoText</strong> kann ein Info-Text mitgegeben werden, der im Dialog angezeigt wird.<para/>
    ''' In <strong>strWindowTitle</strong> wird der Text der Dialog-Titelzeile festgelegt.<para/>
    ''' Der Index der Spalte, in welcher der zurückzugebende Wert liegt, wird in <strong>strRetValColIdxOrName</strong> übergeben.
    ''' Dies kann auch als Listenindex der Spalte oder als Spaltenname angegeben werden.<para/>
    ''' <strong>objDftVal</strong> enthält den Wert, der in der Liste als Default-Eintrag vormarkiert ist.<para/>
    ''' Über <strong>strInvisibleColList</strong> können bestimmte Spalten in der Übergabetabelle vom Anzeigen in der Tabelle ausgeschlossen werden.<br/>
    ''' Wird als Element der Wert "0" übergeben, werden alle Spalten angezeigt.<br/>
    ''' Werden hier z.B. mehrere Spaltenname per Komma getrennt übergeben, werden diese Spalten nicht angezeigt.<br/>
    ''' Die Angabe der auszublendenden Spalten erfolgt analog zur Angabe der zurückzugebenden Spalte über Index oder Namen.<para/>
    ''' <strong>blnMultiSelect</strong> legt fest, ob ein oder mehrere Einträge in der Liste ausgewählt werden können.<para/>
    ''' In <strong>objRetValOnCancel</strong> wird der Variablenwert angngeben, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der value "Nothing".<para/>
    ''' Die Ladeart der Daten wird im Mode <strong>intCreateValueListMode</strong> übergeben:
    ''' 0 = sofort (vor dem Öffnen des Dialog-Formular - auch für Non-Modal Anzeigemodes),
    ''' 1 = erst bei Anzeigen des Dialog-Formulars.<para/>
    ''' In <strong>intShowFormMode</strong> wird der Code für den Anzeigemodus der Dialog-Box übergeben.<br/>
    ''' 0 = Dialog wird modal angezeigt, 1 = Dialog wird non-modal Topmost angezeigt und 2 = Dialog wird non-modal angezeigt.<para/>
    ''' Im Rückgabeparameter <strong>blnRet_DialogCancelled</strong> wird zurückgemeldet, ob der Dialog durch den Benutzer abgebrochen wurde.<para/>
    ''' In <strong>intExHandlingMode</strong> wird der Code für die interne Fehlerbehandlung übergeben.<br/>
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled inside this method.<para/>
    '''  <strong>intAutoSizeRowsMode</strong> (von [Notset] bis Row-Header) legt fest, ob die Anzeigehöhe der Zeilen automatisch angepasst wird.<para/>
    ''' <strong>ACHTUNG:</strong> Das Setzen auf die Optionen "ColumnHeadersHeight", "AllCells(Header)" und "DisplayedCells(Header)"
    ''' führt zu einer stark reduzierten Geschwindigkeit beim Dialogaufuf bzw. Scrollen.
    ''' Liegen mehr als 1.000 Zeilen in der Datatable vor, sollte "Notset" oder "DisplayedCells" verwendet werden, da hier die Geschwindigkeit erhalten bleibt
    ''' und das Ergebniss keine Auswirkungen hat.<para/>
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection.</param>
    ''' <param name="strSQLSelect">SQL-Select-String, welcher die Liste der anzuzeigen Daten liefert.</param>
    ''' <param name="strDialogInfoText">Info-Text, welcher im Dialog über den Einträgen angezeigt wird.<br/>
    ''' Default ist der leere String "".</param>
    ''' <param name="strWindowTitle">Dialog-Titelzeilentext.<br/>
    ''' Default ist "Eintrag auswählen...".</param>
    ''' <param name="strRetValColIdxOrName">Spalten-Index ("0", "1", ...) oder Name ("ID", "Eintrag", ...) welcher den zurückzugebenden Wert enthält.<br/>
    ''' Default ist das erste Feld der Tabelle "0". </param>
    ''' <param name="objDftVal">Der Wert des Datenfeldes, welches in der Auswahl vormarkiert werden soll.</param>
    ''' <param name="strInvisibleColList">Index- und/oder Namensliste von auszublendner Spalten.<br/>
    ''' Default ist "0" für kein Feld.</param>
    ''' <param name="blnMultiSelect">Ja/Nein-Option, ob Mehrfachauswahl möglich sein soll.<br/>
    ''' Default ist Einfachauswahl "False".</param>
    ''' <param name="objRetValOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der Wert Nothing.</param>
    ''' <param name="strDftSort">SQL-Sortierstring (EBNF: intName  [ASC|DESC]  [, ...]).<br/>
    ''' Default ist "" (keine Sortierung möglich oder durch Datasource bereits sortiert). </param>
    ''' <param name="intShowFormMode">0 = Dlg modal, 1 = Dlg non-modal + top, 2 = Dlg non-modal nicht top.<br/>
    ''' Default (0) ist Dialog modal.</param>
    ''' <param name="intCreateValueListMode">The GetValuesList Mode: 0 = onLoad (Before showing Dlgform. 1 = First time on ShowForm().<br/>
    ''' Default is 0 - onLoad.</param>
    ''' <param name="blnRet_DialogCancelled">[OUT] Gibt zurück ob der Dialog durch den Benutzer abgebrochen wurde.<br/>
    ''' Default is False.  </param>
    ''' <param name="intExHandlingMode">Error Handling Mode [Default=Show Error and Rethrow to Caller]: 
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled by the this method itselve (recommended).</param>
    ''' <param name="intAutoSizeRowsMode">Gibt an, ob und wie die Anzeigehöhe der Zeilen automatisch angepasst wird. Default="None".
    ''' Die Option "Row-Header" wird wegen Überschreiben Standard-Handler i.d.R. auf None gesetzt.</param>
    ''' <returns>Object: Wert, welcher in der Auswahlliste ausgewählt wurde.</returns>
    ''' <seealso>Class clsToolsDiv.vb - siehe auch im Form Designer: frmGetValueFromDialog.aspx</seealso>
    ''' <datecreated>01.04.2018, 02:03 (8 Parameter)</datecreated>
    ''' <version>EB 4.7</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' 23.11.2018   EB 4.0:        [param intAutoSizeRowsMode added]
    ''' </history>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function GetValueFromDialog(ByVal cnn As System.Data.Common.DbConnection,
                                              ByVal strSQLSelect As String,
                                              Optional ByVal strDialogInfoText As String = "Bitte einen Eintrag aus der Liste auswählen.",
                                              Optional ByVal strWindowTitle As String = "Eintrag auswählen...",
                                              Optional ByVal strRetValColIdxOrName As String = "0",
                                              Optional ByVal objDftVal As Object = Nothing,
                                              Optional ByVal strInvisibleColList As String = "0",
                                              Optional ByVal blnMultiSelect As Boolean = False,
                                              Optional ByVal objRetValOnCancel As Object = Nothing,
                                              Optional ByVal strDftSort As String = "",
                                              Optional ByVal intShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.showDialog,
                                              Optional ByVal intCreateValueListMode As frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum =
                                                                                frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum.FromSqlOnFormLoad,
                                              Optional ByRef blnRet_DialogCancelled As Boolean = False,
                                              Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow,
                                              Optional ByVal intAutoSizeRowsMode As clsDataGrid.DataGridViewAutoSizeRowsModeEnum = clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None
                                                  ) As Object
        Try
            ' In the OnFormLoad mode, the rows are fetched here before any window exists, and the
            ' DataTable overload does the display. A failing query therefore ends in the Catch
            ' below before a form is created.
            If intCreateValueListMode = frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum.FromSqlOnFormLoad Then
                Dim dt As DataTable = clsDataSQLTools.GetDataTableByReader(cnn, strSQLSelect, "", "", "", Nothing, CType(-1, LoadOption), False, "")
                Return GetValueFromDialog(dt, strDialogInfoText, strWindowTitle, strRetValColIdxOrName, objDftVal, strInvisibleColList, blnMultiSelect, objRetValOnCancel, strDftSort, intShowFormMode, blnRet_DialogCancelled, intExHandlingMode, intAutoSizeRowsMode)
            Else
                '... mode = 1 = Load SQL-Select and Create-ValueList First on ShowForm
                Dim F As New frmGetValueFromDialog

                ' In the delayed mode, the form receives the caller's connection and the SQL text.
                ' In a non-modal mode, the form still holds cnn after this method returns, so the
                ' caller must not dispose cnn while the form is open.
                F.cnn = cnn
                F.SQLSelect = strSQLSelect
                F.WindowTitle = CType(IIf(strWindowTitle.Length > 0, strWindowTitle, "Eintrag auswählen..."), String)
                F.DialogInfoText = strDialogInfoText
                F.MultiSelect = blnMultiSelect
                F.AutoSizeRowsMode = intAutoSizeRowsMode
                F.InvisibleColList = strInvisibleColList
                F.RetValColIdxOrName = strRetValColIdxOrName
                F.RetValOnCancel = objRetValOnCancel
                F.DftVal = objDftVal
                F.DftSort = strDftSort
                F.CreateValueListMode = intCreateValueListMode
                F.ShowFormMode = intShowFormMode
                F.ShowForm()
                ' The result handling matches the DataTable overload. Modal mode returns the
                ' selection or objRetValOnCancel, and non-modal modes return the window handle.
                If intShowFormMode = clsEnums.ShowFormMode.showDialog Then
                    If F.DialogResult = Windows.Forms.DialogResult.OK Then
                        blnRet_DialogCancelled = False
                        Return F.RetVal
                    Else
                        blnRet_DialogCancelled = True
                        Return objRetValOnCancel
                    End If
                Else
                    '... if Dlg was opend in nonModal-Mode ...
                    ' no values to Return - to Return the DlgFormHandle for processing in the calling method
                    Return F.Handle
                End If

            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", intExHandlingMode, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Ruft ein Dialogformular auf, welches die Daten der übergebenen Datentabelle in einem Datagrid anzeigt.<para/>
    ''' In <strong>strDialogInfoText</strong> kann ein Info-Text mitgegeben werden, der im Dialog angezeigt wird.<para/>
    ''' In <strong>strWindowTitle</strong> wird der Text der Dialog-Titelzeile festgelegt.<para/>
    ''' Der Index der Spalte, in welcher der zurückzugebende Wert liegt, wird in <strong>strRetValColIdxOrName</strong> übergeben.
    ''' Dies kann auch als Listenindex der Spalte oder als Spaltenname angegeben werden.<para/>
    ''' <strong>objDftVal</strong> enthält den Wert, der in der Liste als Default-Eintrag vormarkiert ist.<para/>
    ''' Über <strong>strInvisibleColList</strong> können bestimmte Spalten in der Übergabetabelle vom Anzeigen in der Tabelle ausgeschlossen werden.<br/>
    ''' Wird als Element der Wert "0" übergeben, werden alle Spalten angezeigt.<br/>
    ''' Werden hier z.B. mehrere Spaltenname per Komma getrennt übergeben, werden diese Spalten nicht angezeigt.<br/>
    ''' Die Angabe der auszublendenden Spalten erfolgt analog zur Angabe der zurückzugebenden Spalte über Index oder Namen.<para/>
    ''' <strong>blnMultiSelect</strong> legt fest, ob ein oder mehrere Einträge in der Liste ausgewählt werden können.<para/>
    ''' In <strong>objRetValOnCancel</strong> wird der Variablenwert angngeben, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der value "Nothing".<para/>
    ''' Die Ladeart der Daten wird im Mode <strong>intCreateValueListMode</strong> übergeben:
    ''' 0 = sofort (vor dem Öffnen des Dialog-Formular - auch für Non-Modal Anzeigemodes),
    ''' 1 = erst bei Anzeigen des Dialog-Formulars.<para/>
    ''' In <strong>intShowFormMode</strong> wird der Code für den Anzeigemodus der Dialog-Box übergeben.<br/>
    ''' 0 = Dialog wird modal angezeigt, 1 = Dialog wird non-modal Topmost angezeigt und 2 = Dialog wird non-modal angezeigt.<para/>
    ''' Im Rückgabeparameter <strong>blnRet_DialogCancelled</strong> wird zurückgemeldet, ob der Dialog durch den Benutzer abgebrochen wurde.<para/>
    ''' In <strong>intExHandlingMode</strong> wird der Code für die interne Fehlerbehandlung übergeben.<br/>
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled inside this method.<para/>
    '''  <strong>intAutoSizeRowsMode</strong> (von [Notset] bis Row-Header) legt fest, ob die Anzeigehöhe der Zeilen automatisch angepasst wird.<para/>
    ''' <strong>ACHTUNG:</strong> Das Setzen auf die Optionen "ColumnHeadersHeight", "AllCells(Header)" und "DisplayedCells(Header)"
    ''' führt zu einer stark reduzierten Geschwindigkeit beim Dialogaufuf bzw. Scrollen.
    ''' Liegen mehr als 1.000 Zeilen in der Datatable vor, sollte "Notset" oder "DisplayedCells" verwendet werden, da hier die Geschwindigkeit erhalten bleibt
    ''' und das Ergebniss keine Auswirkungen hat.<para/>
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection.</param>
    ''' <param name="strSQLSelect">SQL-Select-String, welcher die Liste der anzuzeigen Daten liefert.</param>
    ''' <param name="strDialogInfoText">Info-Text, welcher im Dialog über den Einträgen angezeigt wird.<br/>
    ''' Default ist der leere String "".</param>
    ''' <param name="strWindowTitle">Dialog-Titelzeilentext.<br/>
    ''' Default ist "Eintrag auswählen...".</param>
    ''' <param name="strRetValColIdxOrName">Spalten-Index ("0", "1", ...) oder Name ("ID", "Eintrag", ...) welcher den zurückzugebenden Wert enthält.<br/>
    ''' Default ist das erste Feld der Tabelle "0".</param>
    ''' <param name="objDftVal">Der Wert des Datenfeldes, welches in der Auswahl vormarkiert werden soll.</param>
    ''' <param name="strInvisibleColList">Index- und/oder Namensliste von auszublendner Spalten.<br/>
    ''' Default ist "0" für kein Feld.</param>
    ''' <param name="blnMultiSelect">Ja/Nein-Option, ob Mehrfachauswahl möglich sein soll.<br/>
    ''' Default ist Einfachauswahl "False".</param>
    ''' <param name="objRetValOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der Wert Nothing.</param>
    ''' <param name="strDftSort">SQL-Sortierstring (EBNF: intName  [ASC|DESC]  [, ...]).<br/>
    ''' Default ist "" (keine Sortierung möglich oder durch Datasource bereits sortiert). </param>
    ''' <param name="intShowFormMode">0 = Dlg modal, 1 = Dlg non-modal + top, 2 = Dlg non-modal nicht top.<br/>
    ''' Default (0) ist Dialog modal.</param>
    ''' <param name="intCreateValueListMode">The GetValuesList Mode: 0 = onLoad (Before showing Dlgform. 1 = First time on ShowForm().<br/>
    ''' Default is 0 - onLoad.</param>
    ''' <param name="blnRet_DialogCancelled">[OUT] Gibt zurück ob der Dialog durch den Benutzer abgebrochen wurde.<br/>
    ''' Default is False.  </param>
    ''' <param name="intExHandlingMode">Error Handling Mode [Default=Show Error and Rethrow to Caller]: 
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled by the this method itselve (recommended).</param>
    ''' <param name="intAutoSizeRowsMode">Gibt an, ob und wie die Anzeigehöhe der Zeilen automatisch angepasst wird. Default="None".
    ''' Die Option "Row-Header" wird wegen Überschreiben Standard-Handler i.d.R. auf None gesetzt.</param>
    ''' <returns>Object: Wert, welcher in der Auswahlliste ausgewählt wurde.</returns>
    ''' <seealso>Class clsToolsDiv.vb - Shared Function GetValueFromDialog(ByVal cnn As System.Data.Common.DbConnection,</seealso>
    ''' <datecreated>23.11.2018, 17:33</datecreated>
    ''' <version>EB 4.7</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function GetValueFromDialog_BySqlCOM(ByVal cnn As System.Data.Common.DbConnection,
                                   ByVal strSQLSelect As String,
                                   Optional ByVal strDialogInfoText As String = "Bitte einen Eintrag aus der Liste auswählen.",
                                   Optional ByVal strWindowTitle As String = "Eintrag auswählen...",
                                   Optional ByVal strRetValColIdxOrName As String = "0",
                                   Optional ByVal objDftVal As Object = Nothing,
                                   Optional ByVal strInvisibleColList As String = "0",
                                   Optional ByVal blnMultiSelect As Boolean = False,
                                   Optional ByVal objRetValOnCancel As Object = Nothing,
                                   Optional ByVal strDftSort As String = "",
                                   Optional ByVal intShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.showDialog,
                                   Optional ByVal intCreateValueListMode As frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum =
                                                                                frmGetValueFromDialog.GetValueFromDialogCreateValueListModeEnum.FromSqlOnFormLoad,
                                   Optional ByRef blnRet_DialogCancelled As Boolean = False,
                                   Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow,
                                   Optional ByVal intAutoSizeRowsMode As clsDataGrid.DataGridViewAutoSizeRowsModeEnum = clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None
                                     ) _
                                  As Object
        Dim objRet As Object
        objRet = GetValueFromDialog(cnn,
                                 strSQLSelect,
                                 strDialogInfoText,
                                 strWindowTitle,
                                 strRetValColIdxOrName,
                                 objDftVal,
                                 strInvisibleColList,
                                 blnMultiSelect,
                                 objRetValOnCancel,
                                 strDftSort,
                                 intShowFormMode,
                                 intCreateValueListMode,
                                 blnRet_DialogCancelled,
                                 intExHandlingMode,
                                 intAutoSizeRowsMode)
        If blnMultiSelect = False Then
            Return objRet
        Else
            'Convert List(Of Object) into Object Arr() - needed for Access interface
            If blnRet_DialogCancelled = False AndAlso TypeOf objRet Is Collections.Generic.List(Of Object) Then
                Return CType(objRet, Collections.Generic.List(Of Object)).ToArray
            ElseIf blnRet_DialogCancelled = False Then
                Return objRet
            Else
                Return objRetValOnCancel
            End If
        End If
    End Function

#End Region

#Region "GetValueFromDialog by objArray (ParamArray 2er Vector)"
    ''' <summary>
    ''' Ruft ein Dialogformular auf, welches die in <strong>objIdsAndCaptionsArr</strong> als ParamArray(Of Object) übergebenen Elemente
    ''' in ParamArray-Format mit objIdsAndCaptionsArr(0, 1, ... intColCnt-1), objIdsAndCaptionsArr(intColCnt, intColCnt+1, ..., intColCnt*2-1), ...
    ''' in der Reihenfolge der Value-Value-Pairs in einem Datagrid anzeigt.
    ''' Die Anzahl der Spalten in der oben erwähnten Reihenfolge wird in <strong>intColCnt</strong> übergeben.<para/>
    ''' In <strong>strDialogInfoText</strong> kann ein Info-Text mitgegeben werden, der im Dialog angezeigt wird.<para/>
    ''' In <strong>strWindowTitle</strong> wird der Text der Dialog-Titelzeile festgelegt.<para/>
    ''' Der Index der Spalte, in welcher der zurückzugebende Wert liegt, wird in <strong>strRetValColIdxOrName</strong> übergeben.
    ''' Dies kann auch als Listenindex der Spalte oder als Spaltenname angegeben werden.<para/>
    ''' <strong>objDftVal</strong> enthält den Wert, der in der Liste als Default-Eintrag vormarkiert ist.<para/>
    ''' Über <strong>strInvisibleColList</strong> können bestimmte Spalten in der Übergabetabelle vom Anzeigen in der Tabelle ausgeschlossen werden.<br/>
    ''' Wird als Element der Wert "0" übergeben, werden alle Spalten angezeigt.<br/>
    ''' Werden hier z.B. mehrere Spaltenname per Komma getrennt übergeben, werden diese Spalten nicht angezeigt.<br/>
    ''' Die Angabe der auszublendenden Spalten erfolgt analog zur Angabe der zurückzugebenden Spalte über Index oder Namen.<para/>
    ''' <strong>blnMultiSelect</strong> legt fest, ob ein oder mehrere Einträge in der Liste ausgewählt werden können.<para/>
    ''' In <strong>objRetValOnCancel</strong> wird der Variablenwert angngeben, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der value "Nothing".<para/>
    ''' In <strong>intShowFormMode</strong> wird der Code für den Anzeigemodus der Dialog-Box übergeben.<br/>
    ''' 0 = Dialog wird modal angezeigt, 1 = Dialog wird non-modal Topmost angezeigt und 2 = Dialog wird non-modal angezeigt.<para/>
    ''' Im Rückgabeparameter <strong>blnRet_DialogCancelled</strong> wird zurückgemeldet, ob der Dialog durch den Benutzer abgebrochen wurde.<para/>
    ''' In <strong>intExHandlingMode</strong> wird der Code für die interne Fehlerbehandlung übergeben.<br/>
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled inside this method.<para/>
    ''' Sollen nur bestimmt Spalten/Daten aus dem Datenarray angezeigt werden, muss deren Index in der Liste der invisible-Columns, kommagetrennt, übergeben werden.<para/>
    '''  <strong>intAutoSizeRowsMode</strong> (von [Notset] bis Row-Header) legt fest, ob die Anzeigehöhe der Zeilen automatisch angepasst wird.<para/>
    ''' <strong>ACHTUNG:</strong> Das Setzen auf die Optionen "ColumnHeadersHeight", "AllCells(Header)" und "DisplayedCells(Header)"
    ''' führt zu einer stark reduzierten Geschwindigkeit beim Dialogaufuf bzw. Scrollen.
    ''' Liegen mehr als 1.000 Zeilen in der Datatable vor, sollte "Notset" oder "DisplayedCells" verwendet werden, da hier die Geschwindigkeit erhalten bleibt
    ''' und das Ergebniss keine Auswirkungen hat.<para/>
    ''' </summary>
    ''' <param name="objIdsAndCaptionsArr">Array mit Key-Caption-Value-Pairs (1:1:n spaltig).</param>
    ''' <param name="strDialogInfoText">Info-Text, welcher im Dialog über den Einträgen angezeigt wird.<br/>
    ''' Default ist der leere String "".</param>
    ''' <param name="strWindowTitle">Dialog-Titelzeilentext.<br/>
    ''' Default ist "Eintrag auswählen...".</param>
    ''' <param name="objDftVal">Der Wert des Datenfeldes, welches in der Auswahl vormarkiert werden soll.</param>
    ''' <param name="blnMultiSelect">Ja/Nein-Option, ob Mehrfachauswahl möglich sein soll.<br/>
    ''' Default ist Einfachauswahl "False".</param>
    ''' <param name="objRetValOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der Wert Nothing.</param>
    ''' <param name="strDftSort">SQL-Sortierstring (EBNF: intName  [ASC|DESC]  [, ...]).<br/>
    ''' Default ist "" (keine Sortierung möglich oder durch Datasource bereits sortiert). </param>
    ''' <param name="intShowFormMode">0 = Dlg modal, 1 = Dlg non-modal + top, 2 = Dlg non-modal nicht top.<br/>
    ''' Default (0) ist Dialog modal.</param>
    ''' <param name="blnRet_DialogCancelled">[OUT] Gibt zurück ob der Dialog durch den Benutzer abgebrochen wurde.<br/>
    ''' Default is False.  </param>
    ''' <param name="intExHandlingMode">Error Handling Mode [Default=Show Error and Rethrow to Caller]: 
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled by the this method itselve (recommended).</param>
    ''' <param name="intColCnt">Die Anzahl der Columns, welche im Array objIdsAndCaptionsArr kommagetrennt übergeben werden.</param>
    ''' <param name="strInvisibleColList">Index- und/oder Namensliste von auszublendner Spalten.<br/>
    ''' Default ist "0" für kein Feld.</param>
    ''' <param name="blnFirstRowAsColNames">Gibt an, ob in der ersten Zeile die Bezeichner der Spalten kommagetrennt übergeben werden.<br/>
    ''' Default ist False.</param>
    ''' <param name="intRetValColIdx">Spalten-Index, welche den zurückzugebenden Wert enthält.<br/>
    ''' Default ist das erste Feld der Tabelle (0).</param>
    ''' <param name="intAutoSizeRowsMode">Gibt an, ob und wie die Anzeigehöhe der Zeilen automatisch angepasst wird. Default="None".
    ''' Die Option "Row-Header" wird wegen Überschreiben Standard-Handler i.d.R. auf None gesetzt.</param>
    ''' <returns>Object: Wert, welcher in der Auswahlliste ausgewählt wurde.</returns>
    ''' <seealso>Class clsToolsDiv.vb - siehe auch im Form Designer: frmGetValueFromDialog.aspx</seealso>
    ''' <datecreated>01.04.2018, 02:03</datecreated>
    ''' <version>EB 5.0</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' 08.03.2020   EB 5.0   [Param intShowFormMode removes call to technically unsteady frmDlg.SetTopMostCallAPI]
    ''' 23.11.2018   EB 4.0   [param intAutoSizeRowsMode added]
    ''' </history>
    ''' <remarks></remarks>
    Public Shared Function GetValueFromDialog(ByVal objIdsAndCaptionsArr() As Object,
                                               Optional ByVal strDialogInfoText As String = "Bitte einen Eintrag aus der Liste auswählen.",
                                               Optional ByVal strWindowTitle As String = "Eintrag auswählen...",
                                               Optional ByVal objDftVal As Object = Nothing,
                                               Optional ByVal blnMultiSelect As Boolean = False,
                                               Optional ByVal objRetValOnCancel As Object = Nothing,
                                               Optional ByVal strDftSort As String = "",
                                               Optional ByVal intShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.showDialog,
                                               Optional ByRef blnRet_DialogCancelled As Boolean = False,
                                               Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow,
                                               Optional ByVal intColCnt As Integer = 2,
                                               Optional ByVal strInvisibleColList As String = "0",
                                               Optional ByVal blnFirstRowAsColNames As Boolean = False,
                                               Optional ByVal intRetValColIdx As Integer = 0,
                                               Optional ByVal intAutoSizeRowsMode As clsDataGrid.DataGridViewAutoSizeRowsModeEnum = clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None
                                                  ) As Object
        Try
            Dim objRet As Object
            Dim dt As DataTable = Nothing

            ' COM-Objekt-Return kann nicht im Falle von NoD < 2 erfolgen. 
            ' Muss also immer commodal als intShowFormMode = 0 aufgerufen werden!
            dt = clsDataSQLTools.GetDataTableFromValuesArr(objIdsAndCaptionsArr, intColCnt, blnFirstRowAsColNames, "ValueList")
            ' The column index is turned into text, for example 1 becomes "1", because the
            ' DataTable overload takes the return column as a string holding either an index or a
            ' name.
            objRet = GetValueFromDialog(dt,
                                             strDialogInfoText,
                                             strWindowTitle,
                                             intRetValColIdx.ToString,
                                             objDftVal,
                                             strInvisibleColList,
                                             blnMultiSelect,
                                             objRetValOnCancel,
                                             strDftSort,
                                             intShowFormMode,
                                             blnRet_DialogCancelled,
                                             intExHandlingMode,
                                             intAutoSizeRowsMode)
            Return objRet
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", intExHandlingMode, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Ruft ein Dialogformular auf, welches die in <strong>objIdsAndCaptionsArr</strong> als ParamArray(Of Object) übergebenen Elemente
    ''' in ParamArray-Format mit objIdsAndCaptionsArr(0, 1, ... intColCnt-1), objIdsAndCaptionsArr(intColCnt, intColCnt+1, ..., intColCnt*2-1), ...
    ''' in der Reihenfolge der Value-Value-Pairs in einem Datagrid anzeigt.
    ''' Die Anzahl der Spalten in der oben erwähnten Reihenfolge wird in <strong>intColCnt</strong> übergeben.<para/>
    ''' In <strong>strDialogInfoText</strong> kann ein Info-Text mitgegeben werden, der im Dialog angezeigt wird.<para/>
    ''' In <strong>strWindowTitle</strong> wird der Text der Dialog-Titelzeile festgelegt.<para/>
    ''' Der Index der Spalte, in welcher der zurückzugebende Wert liegt, wird in <strong>strRetValColIdxOrName</strong> übergeben.
    ''' Dies kann auch als Listenindex der Spalte oder als Spaltenname angegeben werden.<para/>
    ''' <strong>objDftVal</strong> enthält den Wert, der in der Liste als Default-Eintrag vormarkiert ist.<para/>
    ''' Über <strong>strInvisibleColList</strong> können bestimmte Spalten in der Übergabetabelle vom Anzeigen in der Tabelle ausgeschlossen werden.<br/>
    ''' Wird als Element der Wert "0" übergeben, werden alle Spalten angezeigt.<br/>
    ''' Werden hier z.B. mehrere Spaltenname per Komma getrennt übergeben, werden diese Spalten nicht angezeigt.<br/>
    ''' Die Angabe der auszublendenden Spalten erfolgt analog zur Angabe der zurückzugebenden Spalte über Index oder Namen.<para/>
    ''' <strong>blnMultiSelect</strong> legt fest, ob ein oder mehrere Einträge in der Liste ausgewählt werden können.<para/>
    ''' In <strong>objRetValOnCancel</strong> wird der Variablenwert angngeben, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der value "Nothing".<para/>
    ''' In <strong>intShowFormMode</strong> wird der Code für den Anzeigemodus der Dialog-Box übergeben.<br/>
    ''' 0 = Dialog wird modal angezeigt, 1 = Dialog wird non-modal Topmost angezeigt und 2 = Dialog wird non-modal angezeigt.<para/>
    ''' Im Rückgabeparameter <strong>blnRet_DialogCancelled</strong> wird zurückgemeldet, ob der Dialog durch den Benutzer abgebrochen wurde.<para/>
    ''' In <strong>intExHandlingMode</strong> wird der Code für die interne Fehlerbehandlung übergeben.<br/>
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled inside this method.<para/>
    ''' Sollen nur bestimmt Spalten/Daten aus dem Datenarray angezeigt werden, muss deren Index in der Liste der invisible-Columns, kommagetrennt, übergeben werden.<para/>
    '''  <strong>intAutoSizeRowsMode</strong> (von [Notset] bis Row-Header) legt fest, ob die Anzeigehöhe der Zeilen automatisch angepasst wird.<para/>
    ''' <strong>ACHTUNG:</strong> Das Setzen auf die Optionen "ColumnHeadersHeight", "AllCells(Header)" und "DisplayedCells(Header)"
    ''' führt zu einer stark reduzierten Geschwindigkeit beim Dialogaufuf bzw. Scrollen.
    ''' Liegen mehr als 1.000 Zeilen in der Datatable vor, sollte "Notset" oder "DisplayedCells" verwendet werden, da hier die Geschwindigkeit erhalten bleibt
    ''' und das Ergebniss keine Auswirkungen hat.<para/>
    ''' </summary>
    ''' <param name="objIdsAndCaptionsArr">Array mit Key-Caption-Value-Pairs (1:1:n spaltig).</param>
    ''' <param name="strDialogInfoText">Info-Text, welcher im Dialog über den Einträgen angezeigt wird.<br/>
    ''' Default ist der leere String "".</param>
    ''' <param name="strWindowTitle">Dialog-Titelzeilentext.<br/>
    ''' Default ist "Eintrag auswählen...".</param>
    ''' <param name="objDftVal">Der Wert des Datenfeldes, welches in der Auswahl vormarkiert werden soll.</param>
    ''' <param name="blnMultiSelect">Ja/Nein-Option, ob Mehrfachauswahl möglich sein soll.<br/>
    ''' Default ist Einfachauswahl "False".</param>
    ''' <param name="objRetValOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der Wert Nothing.</param>
    ''' <param name="strDftSort">SQL-Sortierstring (EBNF: intName  [ASC|DESC]  [, ...]).<br/>
    ''' Default ist "" (keine Sortierung möglich oder durch Datasource bereits sortiert). </param>
    ''' <param name="intShowFormMode">0 = Dlg modal, 1 = Dlg non-modal + top, 2 = Dlg non-modal nicht top.<br/>
    ''' Default (0) ist Dialog modal.</param>
    ''' <param name="blnRet_DialogCancelled">[OUT] Gibt zurück ob der Dialog durch den Benutzer abgebrochen wurde.<br/>
    ''' Default is False.  </param>
    ''' <param name="intExHandlingMode">Error Handling Mode [Default=Show Error and Rethrow to Caller]: 
    ''' 0 = Errors were thrown to the caller (calling method), 1 = Errors were handled by the this method itselve (recommended).</param>
    ''' <param name="intColCnt">Die Anzahl der Columns, welche im Array objIdsAndCaptionsArr kommagetrennt übergeben werden.</param>
    ''' <param name="strInvisibleColList">Index- und/oder Namensliste von auszublendner Spalten.<br/>
    ''' Default ist "0" für kein Feld.</param>
    ''' <param name="blnFirstRowAsColNames">Gibt an, ob in der ersten Zeile die Bezeichner der Spalten kommagetrennt übergeben werden.<br/>
    ''' Default ist False.</param>
    ''' <param name="intRetValColIdx">Spalten-Index, welche den zurückzugebenden Wert enthält.<br/>
    ''' Default ist das erste Feld der Tabelle (0).</param>
    ''' <param name="intAutoSizeRowsMode">Gibt an, ob und wie die Anzeigehöhe der Zeilen automatisch angepasst wird. Default="None".
    ''' Die Option "Row-Header" wird wegen Überschreiben Standard-Handler i.d.R. auf None gesetzt.</param>
    ''' <returns>Object: Wert, welcher in der Auswahlliste ausgewählt wurde.</returns>
    ''' <seealso>Class clsToolsDiv.vb - Shared Function GetValueFromDialog(ByVal dt As DataTable</seealso>
    ''' <datecreated>08.03.2020</datecreated>
    ''' <version>EB 5.0</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <remarks></remarks>
    Public Function GetValueFromDialog_ByIdAndCaptArrCOM(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)>
                                                   ByRef objIdsAndCaptionsArr() As Object,
                                                   Optional ByVal strDialogInfoText As String = "Bitte einen Eintrag aus der Liste auswählen.",
                                                   Optional ByVal strWindowTitle As String = "Eintrag auswählen...",
                                                   Optional ByVal objDftVal As Object = Nothing,
                                                   Optional ByVal blnMultiSelect As Boolean = False,
                                                   Optional ByVal objRetValOnCancel As Object = Nothing,
                                                   Optional ByVal strDftSort As String = "",
                                                   Optional ByVal intShowFormMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.showDialog,
                                                   Optional ByRef blnRet_DialogCancelled As Boolean = False,
                                                   Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.ShowMsgAndReThrow,
                                                   Optional ByVal intColCnt As Integer = 2,
                                                   Optional ByVal strInvisibleColList As String = "0",
                                                   Optional ByVal blnFirstRowAsColNames As Boolean = False,
                                                   Optional ByVal intRetValColIdx As Integer = 0,
                                                   Optional ByVal intAutoSizeRowsMode As clsDataGrid.DataGridViewAutoSizeRowsModeEnum = clsDataGrid.DataGridViewAutoSizeRowsModeEnum.None
                                         ) _
                                      As Object
        ' The array parameter is marshalled as a SAFEARRAY of VARIANT and taken ByRef, because VBA
        ' passes arrays only by reference. Declared any other way, an Access array could not be
        ' passed.
        Dim objRet As Object
        objRet = GetValueFromDialog(objIdsAndCaptionsArr,
                                     strDialogInfoText,
                                     strWindowTitle,
                                     objDftVal,
                                     blnMultiSelect,
                                     objRetValOnCancel,
                                     strDftSort,
                                     intShowFormMode,
                                     blnRet_DialogCancelled,
                                     intExHandlingMode,
                                     intColCnt,
                                     strInvisibleColList,
                                     blnFirstRowAsColNames,
                                     intRetValColIdx,
                                     intAutoSizeRowsMode)
        If blnMultiSelect = False Then
            Return objRet
        Else
            'Convert List(Of Object) into Object Arr() - needed for Access interface
            If blnRet_DialogCancelled = False AndAlso TypeOf objRet Is Collections.Generic.List(Of Object) Then
                Return CType(objRet, Collections.Generic.List(Of Object)).ToArray
            ElseIf blnRet_DialogCancelled = False Then
                Return objRet
            Else
                Return objRetValOnCancel
            End If
        End If
    End Function
#End Region

#End Region


#Region "GetNumberFromDialog"
    ''' <summary>
    ''' Läßt eine numerischen Wert vom Benutzer eingeben.
    ''' In <strong>decDftValue</strong> kann ein Default-numerische Wert vorbelegt werden - im Dialogfenster
    ''' kann dieser Defaults-Wert überschrieben bzw. nach Manier des Benutzers angepaßt werden.<para/>
    ''' In <strong>strPromt</strong> kann ein Info-Text mitgegeben werden, der im Dialog angezeigt wird.<para/>
    ''' In <strong>strWindowCaption</strong> kann der Text der Dialog-Titelzeile festgelegt werden.<para/>
    ''' In <strong>decMinValue</strong> und <strong>decMaxValue</strong> können als Abbruchkriterien dienende Minimal- bzw.
    ''' Maximal-Werte eingetragen werden.Wird ein Wert außerhalb dieser Limits eingegeben, wird dies automatisch überprüft
    ''' und der Benutzer entsprechend auf den Fehler hingewiesen.<para/>
    ''' <strong>decRetOnCancel</strong> ist der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.
    ''' Default ist der value "Nothing".<para/>
    ''' </summary>
    ''' <param name="strPromt">Info-Text, welcher im Dialog oberhalb der Eingabebox angezeigt wird.<br/>
    ''' Defaultwert ist "Bitte numerischen Wert eingeben.".</param>
    ''' <param name="strWindowCaption">Text der Dialogbox-Titelzeile.<br/>
    ''' Default Titelzeilentext ist "Numerischen Wert erfassen".</param>
    ''' <param name="intDecimalPlaces">Anzahl der erlaubten Nachkommastellen - je nach Auswahl können Werte mit Nachkommastellen eingegeben werden.
    ''' Der eingegebene Wert wird nach Eingabe automatisch auf diese Option gerundet.<br/>
    ''' Default ist "0".</param>
    ''' <param name="decDftValue">Default werde der numerischen Eingabebox.<br/>
    ''' Default ist der Wert 0.</param>
    ''' <param name="decMinValue">Kleinstwert, welcher erlaubt ist.<br/>
    ''' Defaultwert ist -79.228.162.514.264.337.593.543.950.335.</param>
    ''' <param name="decMaxValue">Größtwert, welcher erlaubt ist.<br/>
    ''' Defaultwert ist 79.228.162.514.264.337.593.543.950.335.</param>
    ''' <param name="decRetOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.<br/>
    ''' Default ist der Wert Nothing.</param>
    ''' <returns>Object: Wert, welcher in der Auswahlliste ausgewählt wurde.</returns>
    ''' <seealso>Class clsToolsDiv.vb - siehe auch im Form Designer: frmGetNumValueFromDialog.aspx</seealso>
    ''' <datecreated>09.02.2021</datecreated>
    ''' <version>EB 5.x</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Shared Function GetNumValueFromDialog(
                            Optional ByVal strPromt As String = "Bitte numerischen Wert eingeben.",
                            Optional ByVal strWindowCaption As String = "Numerischen Wert erfassen",
                            Optional ByVal intDecimalPlaces As Integer = 0,
                            Optional ByVal decDftValue As Decimal = 0D,
                            Optional ByVal decMinValue As Decimal = Decimal.MinValue,
                            Optional ByVal decMaxValue As Decimal = Decimal.MaxValue,
                            Optional ByVal decRetOnCancel As Decimal? = Nothing
                                                                                    ) As Decimal?
        Dim F As New frmGetNumValueFromDialog
        Dim decRet As Decimal? = Nothing
        Dim strMinMaxValInfo As String
        Try
            F.lblPromt.Text = strPromt
            F.Text = strWindowCaption
            ' DecimalPlaces, Minimum and Maximum are set before Value on purpose. NumericUpDown
            ' rejects a Value outside Minimum..Maximum, so setting the limits first lets any
            ' default inside the caller's range be accepted.
            F.ctlNumValue.DecimalPlaces = intDecimalPlaces
            F.ctlNumValue.Minimum = decMinValue
            F.ctlNumValue.Maximum = decMaxValue
            ' A decDftValue outside decMinValue..decMaxValue raises ArgumentOutOfRangeException
            ' here. The Catch shows the error, the method returns Nothing, and no dialog appears.
            F.ctlNumValue.Value = CDec(decDftValue)
            strMinMaxValInfo = ""
            ' The Decimal extremes mean no limit was given, so only real limits are listed. With
            ' limits 0 and 100, the label reads "MIN Wert: 0 | MAX Wert: 100" and is highlighted
            ' in khaki.
            If decMinValue <> Decimal.MinValue Then
                strMinMaxValInfo = "MIN Wert: " & decMinValue.ToString
            End If
            If decMaxValue <> Decimal.MaxValue Then
                If Not String.IsNullOrEmpty(strMinMaxValInfo) Then
                    strMinMaxValInfo &= " | "
                End If
                strMinMaxValInfo &= "MAX Wert: " & decMaxValue.ToString
            End If
            F.lblMinMaxValInfo.Text = strMinMaxValInfo
            If Not String.IsNullOrEmpty(strMinMaxValInfo) Then
                F.lblMinMaxValInfo.BackColor = Color.Khaki
            End If

            F.ShowDialog()
            If F.DialogResult = Windows.Forms.DialogResult.OK Then
                decRet = F.ctlNumValue.Value
                ' Typed input can carry more digits than DecimalPlaces allows, so the value is
                ' rounded again here. AwayFromZero turns 2.5 into 3 and -2.5 into -3, where
                ' banker's rounding would give 2.
                decRet = Decimal.Round(Convert.ToDecimal(decRet), intDecimalPlaces, MidpointRounding.AwayFromZero)
                'Test inwieweit origVal und decRet divergieren ...
                If decRet <> F.ctlNumValue.Value Then
                    ' The user is told only when rounding changed the value. With 2 places and
                    ' input 3.14159, the message shows 3.14159 -> 3.14.
                    MsgBox("Ihre Eingabe wurde auf " & intDecimalPlaces.ToString & " Dezimalstellen gerundet!" & vbCrLf &
                           F.ctlNumValue.Value.ToString & " -> " & decRet.ToString)
                End If
            Else
                ' On Cancel, decRetOnCancel is returned as given, which may be Nothing. An error
                ' also returns Nothing, so callers who need to tell the two apart should pass a
                ' non-Nothing decRetOnCancel.
                decRet = decRetOnCancel
            End If

            Return decRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        Finally
            ' Finally closes the form on every path, including the early Returns above.
            F.Close()
            F = Nothing
        End Try
    End Function


    ''' <summary>
    ''' <inheritdoc cref="GetNumValueFromDialog(String, String, Integer, Decimal, Decimal, Decimal, Nullable(Of Decimal))"/>
    ''' </summary>
    ''' <param name="strPromt">Info-Text, welcher im Dialog oberhalb der Eingabebox angezeigt wird.</param>
    ''' <param name="strWindowCaption">Text der Dialogbox-Titelzeile.</param>
    ''' <param name="intDecimalPlaces">Anzahl der erlaubten Nachkommastellen - je nach Auswahl können Werte mit Nachkommastellen eingegeben werden.
    ''' Der eingegebene Wert wird nach Eingabe automatisch auf diese Option gerundet.</param>
    ''' <param name="decDftValue">Default werde der numerischen Eingabebox.</param>
    ''' <param name="decMinValue">Kleinstwert, welcher erlaubt ist.</param>
    ''' <param name="decMaxValue">Größtwert, welcher erlaubt ist.</param>
    ''' <param name="decRetOnCancel">Der Rückgabewert, welcher im Abbruchfall zurückzugeben ist.</param>
    ''' <returns>Double: Wert, welcher in der Auswahlliste ausgewählt wurde (Double.MinValue, wenn kein Wert vorliegt).</returns>
    ''' <seealso>Class clsToolsDiv.vb - siehe auch Shared Function GetNumValueFromDialog(strPromt As String</seealso>
    ''' <datecreated>09.02.2021</datecreated>
    ''' <version>EB 5.x</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <remarks></remarks>
    <ComVisible(True)>
    Public Function GetNumValueFromDialogCOM(
                            ByVal strPromt As String,
                            ByVal strWindowCaption As String,
                            ByVal intDecimalPlaces As Integer,
                            ByVal decDftValue As Double,
                            ByVal decMinValue As Double,
                            ByVal decMaxValue As Double,
                            ByVal decRetOnCancel As Double
                                                                      ) As Double
        Dim decRet As Double?

        ' Each Double goes through CDec. A value beyond Decimal's range, about ±7.9E+28, raises an
        ' OverflowException before the dialog opens. That includes Double.MinValue and
        ' Double.MaxValue, and this wrapper does not catch the exception.
        decRet = GetNumValueFromDialog(
                            strPromt,
                            strWindowCaption,
                            intDecimalPlaces,
                            CDec(decDftValue),
                            CDec(decMinValue),
                            CDec(decMaxValue),
                            CDec(decRetOnCancel))
        ' A cancel value is always passed from here, so Nothing comes only from an error in the
        ' dialog. Double.MinValue is the marker for that case, and COM callers test for it.
        If decRet Is Nothing Then
            decRet = Double.MinValue
        End If
        Return CDbl(decRet)
    End Function
#End Region


#Region "ShowWinExplorer"

    ''' <summary>
    ''' Öffnet den Windows-Explorer im angegebenen Startordner bzw. markiert die angegebene Datei.
    ''' </summary>
    ''' <param name="vInitDirOrFileToSelect">Der Pfad für den Startordner oder der Pfad und Name einer Datei.
    ''' Default ist "" (leerer String).</param>
    ''' <param name="intWindowStyle">Der Anzeigemodus des Windows-Explorers (Normalgröße, Vollbild, Symbolleiste, Desktop, ...).
    ''' Defaultmäßig ist der Wert "1" (normal) eingestellt.</param>
    ''' <returns>Boolean: True wenn Aktion ok, sonst ein False.</returns>
    ''' <datecreated>23.07.2021, 15:00</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    <ComVisible(False)>
    Public Shared Function ShowWinExplorer(Optional vInitDirOrFileToSelect As String = "",
                                           Optional ByVal intWindowStyle As clsEnums.ProcessWindowStyleEnum = clsEnums.ProcessWindowStyleEnum.normal) As Boolean
        Dim cmd As String
        Dim p As Process

        Try
            ' An existing file is highlighted inside its folder with /select. Anything else, such
            ' as a folder, a missing file or "", is handed to /root as the root to open. The
            ' quotes keep paths with spaces as one argument.
            If File.Exists(vInitDirOrFileToSelect) Then
                cmd = "/select,""" & vInitDirOrFileToSelect & """"
            Else
                cmd = "/root,""" & vInitDirOrFileToSelect & """"
            End If
            p = New Process
            p.StartInfo.FileName = "explorer.exe"
            p.StartInfo.Arguments = cmd
            p.StartInfo.WindowStyle = CType(intWindowStyle, ProcessWindowStyle)
            ' True means only that explorer.exe was started. Explorer does not report whether it
            ' could open the path.
            p.Start()
            Return True

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Öffnet den Windows-Explorer im angegebenen Startordner bzw. markiert die angegebene Datei.
    ''' </summary>
    ''' <param name="vInitDirOrFileToSelect">Der Pfad für den Startordner oder der Pfad und Name einer Datei.
    ''' Default ist "" (leerer String).</param>
    ''' <param name="intWindowStyle">Der Anzeigemodus des Windows-Explorers (Normalgröße, Vollbild, Symbolleiste, Desktop, ...).
    ''' Defaultmäßig ist der Wert "1" (normal) eingestellt.</param>
    ''' <returns>Boolean: True wenn Aktion ok, sonst ein False.</returns>
    ''' <datecreated>23.07.2021, 15:00</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    <ComVisible(True),
     System.Diagnostics.DebuggerStepThrough()>
    Public Function ShowWinExplorerCOM(Optional vInitDirOrFileToSelect As String = "",
                                       Optional ByVal intWindowStyle As clsEnums.ProcessWindowStyleEnum =
                                                  clsEnums.ProcessWindowStyleEnum.normal) _
        As Boolean
        Return ShowWinExplorer(vInitDirOrFileToSelect, intWindowStyle)
    End Function

#End Region


#Region "WebSiteShowInBrowser"
    ''' <summary>
    ''' Öffnet die angegebene Web-Adresse im Standard-Browser.
    ''' </summary>
    ''' <param name="strUrl">Die aufzurufende Web-Adresse.</param>
    ''' <returns>Process: der gestartete Prozess.</returns>
    ''' <datecreated>23.07.2021, 15:00</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Shared Function ShowWebSiteInBrowser(strUrl As String) _
            As Process
        ' Process.Start with a single string uses shell execution in .NET Framework, so the URL
        ' opens in the registered default handler. It returns Nothing when the request is passed
        ' to a process that is already running.
        Return Process.Start(strUrl)
    End Function

    ''' <summary>
    ''' Öffnet die angegebene Web-Adresse im Standard-Browser.
    ''' </summary>
    ''' <param name="strUrl">Die aufzurufende Web-Adresse.</param>
    ''' <returns>Integer: Prozess-ID des gestarteten Prozesses (0, wenn kein neuer Prozess gestartet wurde).</returns>
    ''' <datecreated>23.07.2021, 15:00</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Function ShowWebSiteInBrowserCOM(strUrl As String) _
        As Integer
        Dim p As Process
        p = ShowWebSiteInBrowser(strUrl)
        ' No new process means there is no ID to return, so 0 marks that case for COM callers.
        If p Is Nothing Then
            Return 0
        End If
        Return p.Id
    End Function
#End Region


#Region "Form-Region"
    ''' <summary>
    ''' Ruft ein Formular auf.
    ''' Wobei der Anzeigemodus in <strong>intShowMode</strong> als "clsEnums.ShowFormMode" übergeben
    ''' und zuerst geprüft wird und im Anschluß entsprechend die Anzeige gesteuert wird.<br/>
    ''' Als Default-Mode ist "show" festgelegt.
    ''' </summary>
    ''' <param name="F">(ByRef) Referenz auf das zu ladende Formular.</param>
    ''' <param name="intShowMode">Anzeigemodus des Forms als "clsEnums.ShowFormMode".<br/>
    ''' Default-Mode ist "show".</param>
    ''' <seealso>Class clsToolsDiv.vb - im Gegenteil dazu siehe: CloseForm sowie DeleteForm</seealso>
    ''' <datecreated>19.02.1999, 16:57</datecreated>
    ''' <version>EB 4.0.0</version>
    ''' <history> 
    ''' 16.02.2018   EB 4.0   [Inline-Doc + Simplify Param intShowMode els Enum]
    ''' </history>
    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Sub ShowForm(ByRef F As Form, intShowMode As clsEnums.ShowFormMode)
        '+++ Methoden-Zweck:   Lädt und zeigt eine gewünschtes Form an
        '+++                   (nach Aktivieren des Load_Events und der Initialisierungen) 
        '+++                   Letztere können auch durch frühzeitiges Exit-Sub verhindert werden.                                                                        
        '+++                   Beim Entladen wird der Startname des Forms an die Unload-Funktion übergeben.                                                      
        '+++                               
        '+++ Wird aufgerufen:  von diversen SWs                            
        '+++
        '+++ Argumente:        F (Opt/Ref)   Name des zu ladenden Formulars                                       
        '+++                   ShowMode      0 = (Default) Form-Anzeigemodus wird nicht geändert
        '+++                                 1 = Fenster soll angezeigt werden
        '+++                                 2 = Fenster soll als Top-Level angezeigt werden  
        '+++                                 3 = Fenster soll modal angezeigt werden (Return erst nach Fensterschließung)
        '+++
        '+++ Verwendete SWs:   diverse                                       
        '+++
        '+++ Returnwert:       keiner (nichts)                                                                                                                       
        '+++                               
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND     
        '+++ Datum:     Beschreibung der Änderungen:                                                                                                                 
        '+++ 19.02.1999 Grunddeklaration                                                                     
        '+++ 03.09.2015 Umstellung auf Non-VB-Forms
        '+++ =======================================================================================================
        'Alle Aufrufe von ShowForm gehen über dieser Funktion, d.h., angepasst auf 32- und 64-Bit

        Select Case intShowMode

            Case clsEnums.ShowFormMode.dontShow
                F.Visible = False

            Case clsEnums.ShowFormMode.show
                F.Show()

            ' The form is shown first and then made topmost. showTopLevel differs from show only
            ' by that extra step.
            Case clsEnums.ShowFormMode.showTopLevel
                F.Show()
                F.TopMost = True

            ' Only this mode blocks until the form closes. Every other mode returns at once, with
            ' the form possibly still open.
            Case clsEnums.ShowFormMode.showDialog
                F.ShowDialog()

            ' Values outside the listed modes leave the form's visibility as it is.
            Case Else
                ' nichts tun
                '(default ist 0 = keine Mode-Änderung)  
        End Select

    End Sub

#End Region


#Region "CreateOkProtectionCode"

    ''' <summary>
    ''' Diese Methode erzeugt einen Code für beim Anklicken einer OK-Button als zusätzliche Sicherheit bzw. Blockade.
    ''' </summary>
    ''' <param name="intOkProtectionLevel">Legt zusätzliche Art des OK-Protections ein - beim Anklicken dieser OK-Btn muss dann je nach Art
    ''' entsprechender Code von der Benutzung beim Button-Click abgefragt werden.</param>
    ''' <returns>String: OK-Protection-Code.</returns>
    ''' <seealso></seealso>
    ''' <datecreated>05.12.2017</datecreated>
    ''' <version>EB 4.0</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function CreateOkProtectionCode(ByVal intOkProtectionLevel As clsEnums.OkProtectionLevelEnum) _
        As String
        Dim strOkProtectionCode As String = ""
        Try
            Select Case intOkProtectionLevel
                Case clsEnums.OkProtectionLevelEnum.NoProtection
                    strOkProtectionCode = ""
                Case clsEnums.OkProtectionLevelEnum.OneDigit
                    strOkProtectionCode = clsRandom.GetRandomNo(0, 9, -1, 0).ToString
                ' Starting the range at 10 (and at 100 for three digits) keeps the code at a fixed
                ' length, because ToString drops no leading zero.
                Case clsEnums.OkProtectionLevelEnum.TwoDigits
                    strOkProtectionCode = clsRandom.GetRandomNo(10, 99, -1, 0).ToString
                Case clsEnums.OkProtectionLevelEnum.ThreeDigits
                    strOkProtectionCode = clsRandom.GetRandomNo(100, 999, -1, 0).ToString
                Case clsEnums.OkProtectionLevelEnum.FourCharCode
                    ' Four or five characters are drawn from digits and lowercase letters, given
                    ' as a comma-separated list.
                    strOkProtectionCode = clsRandom.CreateRandomCode(4, 1, "", "0,1,2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,l,m,n,o,p,q,r,s,t,u,v,w,x,y,z", False, 0)
                Case clsEnums.OkProtectionLevelEnum.FiveCharCode
                    strOkProtectionCode = clsRandom.CreateRandomCode(5, 1, "", "0,1,2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,l,m,n,o,p,q,r,s,t,u,v,w,x,y,z", False, 0)
                Case Else
                    ' Levels not listed here fall back to the five-character code.
                    strOkProtectionCode = clsRandom.CreateRandomCode(5, 1, "", "0,1,2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,l,m,n,o,p,q,r,s,t,u,v,w,x,y,z", False, 0)
            End Select
            Return strOkProtectionCode
        Catch ex As Exception
            ' Errors are not raised. "???" is returned as the code instead.
            Return "???"
        End Try
    End Function

    ''' <summary>
    ''' Diese Methode erzeugt einen Code für beim Anklicken einer OK-Button als zusätzliche Sicherheit bzw. Blockade.
    ''' </summary>
    ''' <param name="intOkProtectionLevel">Legt zusätzliche Art des OK-Protections ein - beim Anklicken dieser OK-Btn muss dann je nach Art
    ''' entsprechender Code von der Benutzung beim Button-Click abgefragt werden.</param>
    ''' <returns>String: OK-Protection-Code.</returns>
    ''' <seealso></seealso>
    ''' <datecreated>20.07.2021</datecreated>
    ''' <version>EB 5.1</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    <ComVisible(True),
     System.Diagnostics.DebuggerStepThrough()>
    Public Function CreateOkProtectionCodeCOM(ByVal intOkProtectionLevel As clsEnums.OkProtectionLevelEnum) _
        As String
        Return CreateOkProtectionCode(intOkProtectionLevel)
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function CloneMeDeep(ByVal src As Object) As Object
        '+++ Methoden-Zweck: Erstellt einen Kopie der angegebenen Variable bzw. Objekt
        '+++                 Die Variable/das Objekt muß vor Aufruf dieser Funktion vom Type System.Serializableattribute als Serializable sein,
        '+++                 d.h. die Variable/das Objekt darf z.B. keine externen Objekte (wie access.application etc.) enthalten!
        '+++ Argumente: 
        '+++ Name    I/O  Typ       Zweck/Bedeutung
        '+++ src     I/O  object   Source-Variablenobjekt
        '+++
        '+++ Rückgabecode:        Object (Bedeutung) [Rückgabe-Datentyp ist immer Object - verwendetes Clone-Object!]
        Dim objBinFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        Try
            ' Nothing is returned as Nothing without touching the formatter.
            If src Is Nothing Then
                Return Nothing
            End If
            Using objMemStream As New System.IO.MemoryStream()
                objBinFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' Every object in the graph must be marked Serializable. Otherwise Serialize
                ' raises a SerializationException, which is displayed, and Nothing is returned.
                objBinFormatter.Serialize(objMemStream, src)
                ' Serialize leaves the stream position at its end, so the stream must be rewound
                ' before Deserialize reads the copy back.
                objMemStream.Seek(0, IO.SeekOrigin.Begin)
                Return objBinFormatter.Deserialize(objMemStream)
            End Using

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueFromList(ByRef objValue As Object, ByVal ParamArray objValueList() As Object) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehrer Werte mit dem übergebenen value "objValue" übereinstimmt.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ val         I/_  Variant False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                   Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 27.02.2000  Grunddeklaration
        '+++ =======================================================================================================
        Try
            Dim objItem As Object
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each objItem In objValueList
                ' Each list item's Equals is used, so boxed types must match exactly: Integer 1
                ' does not equal Long 1. A Nothing entry throws when reached, which is shown as an
                ' error and answered with False. An empty list gives False.
                If objItem.Equals(objValue) Then
                    Return True
                End If
            Next objItem
            'Für alle Werte der Liste gilt: Keine Übereinstimmung() 
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    <ComVisible(False),
   System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueFromList(ByRef strValue As String,
                                              ByVal intStrCompMode As StringComparison,
                                              ByVal ParamArray strValueList() As String) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehrer Werte mit dem übergebenen String  value "strValue" übereinstimmt.
        '+++                   Die Art des String-Vergleichs wird über intStrCompMode festgelegt
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ val         I/_  Variant False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                   Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 02.08.2021  Ergänzung im intStrCompMode
        '+++ =======================================================================================================
        Try
            Dim strItem As String
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each strItem In strValueList
                ' intStrCompMode sets case and culture, for example
                ' StringComparison.OrdinalIgnoreCase. A Nothing strValue matches nothing, and a
                ' Nothing list entry throws into the Catch.
                If strItem.Equals(strValue, intStrCompMode) Then
                    Return True
                End If
            Next strItem
            'Für alle Werte der Liste gilt: Keine Übereinstimmung() 
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function


    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueFromList(ByRef intValue As Integer, ByVal ParamArray intValueList() As Integer) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehrer Werte mit dem übergebenen value "intValue" übereinstimmt.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ val         I/_  Variant False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                   Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 17.03.2021  Ergänzung intValue
        '+++ =======================================================================================================
        Try
            Dim intItem As Integer
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each intItem In intValueList
                ' An empty list gives False.
                If intItem.Equals(intValue) Then
                    Return True
                End If
            Next intItem
            'Für alle Werte der Liste gilt: Keine Übereinstimmung() 
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function


    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueFromList(ByRef dtmValue As DateTime, ByVal ParamArray dtmValueList() As DateTime) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehrer Werte mit dem übergebenen value "dtmValue" übereinstimmt.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ val         I/_  Variant False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                   Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 26.03.2021  Ergänzung dtmValue + dtmValueList As DateTime
        '+++ =======================================================================================================
        Try
            Dim itm As DateTime
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each itm In dtmValueList
                ' DateTime.Equals compares ticks only. A local and a UTC value with the same ticks
                ' count as equal, even though they mean different moments.
                If itm.Equals(dtmValue) Then
                    Return True
                End If
            Next

            'Für alle Werte der Liste gilt: Keine Übereinstimmung() 
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueTrue(ByVal ParamArray blnExprList() As Boolean) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehr Boolean-Expressions TRUE (oder Not FALSE) sind,
        '+++                   d.h. 1 OR 2 OR 3 ... = TRUE.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ blnExprList I/_  Boolean False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                  Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 27.02.2000  Grunddeklaration (IsAnyExprTrue)
        '+++ 26.03.2021  Rename von IsAnyExprTrue in IsAnyValueTrue
        '+++ =======================================================================================================
        Try
            Dim blnItm As Boolean
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each blnItm In blnExprList
                ' The first True ends the scan. An empty argument list gives False.
                If blnItm Then
                    Return True
                End If
            Next blnItm
            'Für alle Argumente der Liste gilt: Keine Expression ist True() 
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueFalse(ByVal ParamArray blnExprList() As Boolean) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehr Boolean-Expressions FALSE sind,
        '+++                   d.h. 1 AND 2 AND 3 ... = FALSE.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ blnExprList I/_  Boolean False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                  Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 27.02.2000  Grunddeklaration (IsAnyExprFalse)
        '+++ 26.03.2021  Rename IsAnyExprFalse in IsAnyValueFalse
        '+++ =======================================================================================================
        Try
            Dim blnItm As Boolean
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each blnItm In blnExprList
                ' The first False ends the scan. An empty argument list gives False.
                If Not (blnItm) Then
                    Return True
                End If
            Next blnItm
            'Für alle Argumente der Liste gilt: Keine Expression ist False()
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function AreAllValuesTrue(ByVal ParamArray blnExprList() As Boolean) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehrer Boolean-Expressions TRUE sind,
        '+++                   d.h. 1 AND 2 AND 3 ... ist.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ blnExprList I/_  Boolean False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                  Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 27.02.2000  Grunddeklaration (AllValuesTrue)
        '+++ 26.03.2021  Rename in AreAllValuesTrue 
        '+++ =======================================================================================================
        Try
            Dim blnItm As Boolean
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each blnItm In blnExprList
                ' An empty argument list gives True, since no value is False.
                If Not (blnItm) Then
                    Return False
                End If
            Next blnItm
            'Für alle Werte der Liste gilt: Alles True() 
            Return True

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function AreAllValuesFalse(ByVal ParamArray blnExprList() As Boolean) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehre Boolean-Expressions FALSE sind,
        '+++                   d.h. 1 OR 2 OR 3 ... ist.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ blnExprList I/_  Boolean False/True-Auswertungsexpression (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                  Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 31.12.2018  Grunddeklaration (AllValuesFalse)
        '+++ 26.03.2021  Rename IsAnyExprFalse in AreAllValuesFalse
        '+++ =======================================================================================================
        Try
            Dim itm As Boolean
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each itm In blnExprList
                ' An empty argument list gives True, since no value is True.
                If (itm) Then
                    Return False
                End If
            Next
            'Für alle Werte der Liste gilt: Alles False() 
            Return True

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function


    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueNothing(ByVal ParamArray objExprList() As Object) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehre Parameters in Not-Set ( -> Nothing) ist.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ objExprList I/_  Object  Object-Expressions (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                  Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 17.09.2003  Grunddeklaration (IsAnyExprFalse)
        '+++ 29.04.2022  IsAnyExprNothing => IsAnyValueNothing
        '+++ =======================================================================================================
        Try
            Dim objItm As Object
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each objItm In objExprList
                ' Only Nothing counts here. DBNull.Value is an object and is not matched.
                If objItm Is Nothing Then
                    Return True
                End If
            Next
            '--- es wurde interessanterweise in der For-Loop kein TRUE zurückgegeben 
            '--- d.h. alle Argumente sind gesetzt (bzw. nicht Nothing)
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    <ComVisible(False),
   System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsAnyValueDBNull(ByVal ParamArray objExprList() As Object) As Boolean
        '+++ Methoden-Zweck:   Überprüft, ob 1 oder mehre Parameters DBNull ist.
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ objExprList I/_  Object  Object-Expressions (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                  Bedeutung: True/False-Wert
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 17.09.2003  Grunddeklaration (IsAnyExprFalse)
        '+++ 29.04.2022  IsAnyExprNothing => IsAnyValueDBNull
        '+++ =======================================================================================================
        Try
            Dim objItm As Object
            '---- einzelne Expressions der Argumentliste überprüfen/auswerten ...
            For Each objItm In objExprList
                ' The call goes through DBNull.Value.Equals, so Nothing entries in the list do not
                ' throw, and they do not count as DBNull.
                If DBNull.Value.Equals(objItm) Then
                    Return True
                End If
            Next
            '--- es wurde interessanterweise in der For-Loop kein TRUE zurückgegeben 
            '--- d.h. alle Argumente sind nicht DBNull
            Return False

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function ParamArrayToArray(ByVal ParamArray objItems() As Object) As Object()
        '+++ Methoden-Zweck:   Kopiert die ParamArray-Items in ein Object-Array und gibt dieses zurück
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ objItems    I/_  Object  Object-Expressions (AND-verknüpft)
        '+++
        '+++ Rückgabecode:            Bedeutung: Object-Array als Items was the ParamArray()
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 16.02.2011  Grunddeklaration
        '+++ =======================================================================================================
        Dim objRetArr() As Object = Nothing
        Try
            ' A call without arguments gives Length 0, and ReDim to -1 gives an empty array rather
            ' than Nothing. The copy is shallow: both arrays refer to the same objects.
            ReDim objRetArr(objItems.Length - 1)
            For i As Integer = 0 To objRetArr.Length - 1
                objRetArr(i) = objItems(i)
            Next
            Return objRetArr

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function


    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function ParamArrayToArray(ByVal ParamArray strItems() As String) As String()
        '+++ Methoden-Zweck:   Kopiert die ParamArray-Items in ein String-Array und gibt dieses zurück
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ strItems    I/_  Object  Object-Expressions (AND-verknüpft)
        '+++
        '+++ Rückgabecode:            Bedeutung: String-Array as Items was the ParamArray()
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 16.02.2011  Grunddeklaration
        '+++ =======================================================================================================
        Try
            Dim strRetArr() As String
            ReDim strRetArr(strItems.Length - 1)
            For i As Integer = 0 To strRetArr.Length - 1
                strRetArr(i) = strItems(i)
            Next

            Return strRetArr

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function ParamArrayToArray(ByVal ParamArray intItems() As Integer) As Integer()
        '+++ Methoden-Zweck:   Kopiert die ParamArray-Items in ein Integer-Array und gibt dieses zurück
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ intItems    I/_  Object  Object-Expressions (AND-verknüpft)
        '+++
        '+++ Rückgabecode:            Bedeutung: Integer-Array as Items was the ParamArray()
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 16.02.2011  Grunddeklaration
        '+++ =======================================================================================================
        Try
            Dim intRetArr() As Integer
            ReDim intRetArr(intItems.Length - 1)
            For i As Integer = 0 To intRetArr.Length - 1
                intRetArr(i) = intItems(i)
            Next
            Return intRetArr

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function ParamArrayToArray(ByVal ParamArray dblItems() As Double) As Double()
        '+++ Methoden-Zweck:   Kopiert die ParamArray-Items in ein Double-Array und gibt dieses zurück
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ       Zweck/Bedeutung
        '+++ dblItems    I/_  Double[]  Double-Expressions (AND-verknüpft)
        '+++
        '+++ Rückgabecode:                    Bedeutung: Double-Array as Items was the ParamArray()
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 16.02.2011  Grunddeklaration
        '+++ 19.12.2019  Eror-Fix "Option Explicit On", dblItems.Length - 1 On intRetArr zuweisung
        '+++ =======================================================================================================
        Try
            Dim dblRetArr() As Double
            ReDim dblRetArr(dblItems.Length - 1)  'BugFix 19.12.2019
            For i As Integer = 0 To dblRetArr.Length - 1
                dblRetArr(i) = dblItems(i)
            Next
            Return dblRetArr

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    <ComVisible(False),
     System.Diagnostics.DebuggerStepThrough()>
    Public Shared Function ParamArrayToArray(ByVal ParamArray dtmItems() As DateTime) As DateTime()
        '+++ Methoden-Zweck:   Kopiert die ParamArray-Items in ein DateTime-Array und gibt dieses zurück
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ         Zweck/Bedeutung
        '+++ dtmItems    I/_  DateTime[]  DateTime-Expressions
        '+++
        '+++ Rückgabecode:                    Bedeutung: DateTime-Array as Items was the ParamArray()
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 21.04.2022  Grunddeklaration
        '+++ =======================================================================================================
        Try
            Dim dtmRetArr() As DateTime
            ReDim dtmRetArr(dtmItems.Length - 1)
            For i As Integer = 0 To dtmRetArr.Length - 1
                dtmRetArr(i) = dtmItems(i)
            Next
            Return dtmRetArr

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function
#End Region

#Region "ShowText"
    ''' <summary>
    ''' Ruft ein Formular auf, welches zur Anzeige von Texten geeignet ist - optional kann ein obere Textzeile gesetzt werden,
    ''' welche dann grafisch groß dargestellt wird.<para/>
    ''' Im Parameter <strong>strTxt</strong> wird der Anzeige-Text übergeben.<para/>
    ''' Über <strong>strHeadline</strong> kann wahlweise eine eigene obere groß dargestellte Textzeile festgelegt werden.<para/>
    ''' Über <strong>strWindowTitle</strong> kann der Text in der Window-Titelzeile festgelegt werden.<para/>
    ''' <strong>intShowMode</strong> stellt den Anzeigemodus der Form dar (modal, non-modal topmost, non-modal).<para/>
    ''' Über <strong>strFontName</strong> kann der Laufzeitanzeigefont eingestellt werden (TNR, Arial, ...).<para/>
    ''' <strong>strFontSize</strong> legt die Schriftgröße der Anzeige fest.
    ''' </summary>
    ''' <param name="strTxt">Anzeige-Text.</param>
    ''' <param name="strHeadline">Lange obere grafisch dominante Textzeile.</param>
    ''' <param name="strWindowTitle">Text der Fenstertitel-Leiste.<br/>
    ''' Default ist "Info".</param>
    ''' <param name="intShowMode">Anzeigemodus der Form.<br/>
    ''' Default ist 1 (NonModal Topmost).</param>
    ''' <param name="strFontName">Runtime-Anzeigefont.</param>
    ''' <param name="sngFontSize">Runtime-Anzeigefont-Größe (8.0, 10.0, 12.0, ...)</param>
    ''' <returns>DialogResult (ShowForm): enthält das DialogResult beim OK bzw. Abbruch der Dialog-Form per User-Aktion.</returns>
    ''' <seealso>Class clsToolsDiv.vb - siehe auch: clsEnums.ShowFormMode</seealso>
    ''' <datecreated>02.03.2004</datecreated>
    ''' <version>EB 4.0</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <remarks></remarks>
    <ComVisible(True),
     System.Diagnostics.DebuggerStepThrough()>
    Public Function DisplayText(ByVal strTxt As String,
                                ByVal strHeadline As String,
                                Optional ByVal strWindowTitle As String = "",
                                Optional ByVal intShowMode As clsEnums.ShowFormMode = clsEnums.ShowFormMode.show,
                                Optional ByVal strFontName As String = "",
                                Optional ByVal sngFontSize As Single = 0) _
                            As Windows.Forms.DialogResult
        '+++ Methoden-Zweck:   Zeige Text im Display-Control an
        '+++
        '+++ Argumente:
        '+++ Name         I/O  Typ     Zweck/Bedeutung
        '+++ strTxt       I/_  String  Anzuzeigender Text
        '+++ strHeadline  I/_  String  Obere groß dargestellte Textzeile
        '+++
        '+++ Rückgabecode:                    Bedeutung: DialogResult der Form
        '+++
        '+++ Verwendete Funktionen:
        '+++ Funktion:       ErrorHandler  Fehler-Behandlung-Prozedur
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 02.03.2004  Grunddeklaration
        '+++ 03.02.2013  ErrGrp implementiert 
        '+++ =======================================================================================================
        Dim F As New frmDisplayText
        Try
            ' Both Nothing and "" are replaced by a default title.
            If String.IsNullOrEmpty(strWindowTitle) Then
                strWindowTitle = "Info..."
            End If
            F.Text = strWindowTitle
            F.lblHeadline.Text = strHeadline
            F.txtDisplayText.Text = strTxt
            F.SetDisplayTextFont(strFontName, sngFontSize)
            ShowForm(F, intShowMode)
            ' For the non-modal modes ShowForm returns at once, and DialogResult is then still
            ' None. Only showDialog yields the user's actual choice.
            Return F.DialogResult

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Windows.Forms.DialogResult.None
        End Try
    End Function
#End Region


#Region "SetFlagToTrue"
    ''' <summary>
    ''' Setzt das Flag <strong>blnFlag</strong> auf True wenn es wie gemäß <strong>SetFlagToTrue</strong> vor Aufruf der Function auf False war.
    ''' Im Rückgabeparameter wird TRUE, wenn das Flag gesetzt vor Aufruf der Besipiel war setzt, ansonsten FALSE wenn das Flag bereits vorher auf True gesetzt war.
    ''' </summary>
    ''' <param name="blnFlag">(ByRef) Checkflag, welches auf True setzt wird.</param>
    ''' <returns>Enum clsToolsDiv.SetFlagToTrueRetEnum - Ret.Value: 1 = WasTrueYet, 3 = SetToTrue (wert entspricht dem Value beim Eintrag im stringBool-Type). </returns>
    ''' <version>EB 3.5</version>
    ''' <history>
    ''' 01.11.2018   EB 4.0
    ''' </history>
    Public Shared Function SetFlagToTrue(ByRef blnFlag As Boolean) _
        As clsToolsDiv.SetFlagToTrueRetEnum
        '+++ Methoden-Zweck:   Setzt das Flag auf True wenn es wie gemäß "SetFlagToTrue"
        '+++                   vor Aufruf der Function auf False war.
        '+++                   Im Rückgabeparameter wird TRUE, wenn das Flag gesetzt vor Aufruf
        '+++                   der Besipiel war, ansonsten FALSE wenn das Flag bereits vorher
        '+++                   auf True gesetzt war.
        '+++ Argumente:
        '+++ Name        I/O  Typ     Zweck/Bedeutung
        '+++ blnFlag     I/_  Boolean Checkflag, welches auf True setzt wird
        '+++
        '+++ Rückgabecode:           Bedeutung: Enum clsToolsDiv.SetFlagToTrueRetEnum - Ret.Value: 1 = WasTrueYet, 3 = SetToTrue
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 01.11.2018  Value = 0/1/True/False durch Enum ersetzt
        '+++ =======================================================================================================
        If Not blnFlag Then
            ' The flag was False, so this call owns it. Only a caller holding SetToTrue should
            ' reset it later.
            blnFlag = True
            Return SetFlagToTrueRetEnum.SetToTrue
        Else
            ' The flag was already set by an outer caller. Passing WasTrueYet to SetFlagToFalse
            ' leaves it set for that outer owner.
            Return SetFlagToTrueRetEnum.WasTrueYet
        End If
    End Function

    ''' <summary>
    ''' Setzt das Flag <strong>blnFlag</strong> auf False.<para/>
    ''' Abhängig vom zweiten Parameter <strong>SetFlagToTrueRet</strong> [ByRef] 
    ''' wird das erste Flag nur zurückgesetzt (auf False gesetzt) wenn das 
    ''' aus dem Setzen des Flags der Enum-Value "SetToTrue" zurückgegeben wurde.<para/>
    ''' Der dritte Parameter <strong>blnAlwaysSetToFalse</strong> 
    ''' legt fest, ob das Flag unabhängig vom vorherigen Setzen des Flag-Check-Return-Values
    ''' immer gesetzt wird.
    ''' </summary>
    ''' <param name="blnFlag">[ByRef] Check-Flag, welches unter Bedingung per Return auf False gesetzt wird.</param>
    ''' <param name="SetFlagToTrueRet">[ByRef] Return-Value of the Method "SetFlagToTrue".</param>
    ''' <param name="blnAlwaysSetToFalse">Gibt an, ob das geprüfte Flag unabhänig vom Setzen
    ''' des Flag-Check-Return-Values unter allen Umständen auf False gesetzt wird.
    ''' Default ist False.</param>
    ''' <returns>Boolean: True, wenn das Flag zurückgesetzt wurde, ansonsten False.</returns>
    ''' <history>
    ''' 01.11.2018   EB 4.0
    ''' </history>
    Public Shared Function SetFlagToFalse(
                                         ByRef blnFlag As Boolean,
                                         ByRef SetFlagToTrueRet As SetFlagToTrueRetEnum,
                                         Optional ByRef blnAlwaysSetToFalse As Boolean = False
                                              ) As Boolean
        '+++ Methoden-Zweck:   Setzt das Flag auf False.
        '+++                   Abhängig von der Parameterübergabe wird der Wert des ersten Flags
        '+++                   nur zurückgesetzt (auf False gesetzt) wenn das aus dem vorherigen
        '+++                   Schritt für das Flag "Flag setzen" der Enum-Value "SetToTrue" zurückgegeben
        '+++                   wurde.
        '+++                   Der dritte Parameter blnAlwaysSetToFalse legt fest, ob das Flag
        '+++                   unabhängig vom vorherigen Setzen des Flags "Flag setzen" immer
        '+++                   gesetzt wird.
        '+++                   Funktion wurde nur im einfachen Bool-Type definiert. Zur Arbeitsoptimierung
        '+++                   im Code und im Sinne der Code-Übersichtlichkeit wurde diese PSet-ähnliche
        '+++                   Behandlung in die Tools_DIV-Lib ausgelicert.
        '+++ Argumente:
        '+++ Name       I/O  Typ                            Zweck/Bedeutung
        '+++ blnFlag     I/O  Boolean                        Checkflag, welches unter Bedingung auf False gesetzt wird (By Ref)
        '+++ SetFlagToTrueRet I/O Enum clsToolsDiv.SetFlagToTrueRetEnum   Return Values der Public Shared Function "SetFlagToTrue" (By Ref)
        '+++ blnAlwaysSetToFalse I/_ Boolean (optional) Gibt an, ob das geprüfte Flag unabhänig vom
        '+++                                                Ergebnis des SetFlagToTrueRet
        '+++                                                unter allen Umständen auf False gesetzt wird. Default ist False.
        '+++                         
        '+++ Rückgabecode:           Bedeutung: Boolean - True, wenn das Flag zurückgesetzt wurde, ansonsten False.
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 01.11.2018  Enum ersetzt Wert SetFlagToTrueRet as Byte
        '+++ =======================================================================================================
        Try
            '--- Setzen des Flag zurücksetzen (-> False), stehe Legende in "SetFlagToTrueRet"
            If (SetFlagToTrueRet = SetFlagToTrueRetEnum.SetToTrue) OrElse blnAlwaysSetToFalse Then
                ' The flag is reset only by the call that set it, or when blnAlwaysSetToFalse
                ' forces it. For nested calls, the inner SetFlagToFalse receives WasTrueYet and
                ' keeps the flag True until the outer call resets it.
                blnFlag = False
            End If
            ' True is returned on every path without an exception, whether or not the flag
            ' changed.
            Return True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.Throw2Caller, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function
#End Region


#Region "GetNewIDNum"

    ''' <summary>
    ''' Ermittelt die neuste aktuelle ID-Nummer aus der Datenbanktabelle + vergeben eine neue Zahl.
    ''' </summary>
    ''' <param name="cnn">Die Datenbank.</param>
    ''' <param name="strFldName">Name des Feldes welches hochgezählt werden soll.</param>
    ''' <param name="strTblName">Name der Tabelle in der die zu zählenden Daten stehen.</param>
    ''' <param name="strCrit">Zusätzlicher Kriterien, welcher für die Evaluierung verwendet wird.</param>
    ''' <param name="intMinNum">Gibt eine Min-Schranke vor, unter welche die Zahlenfolge begrenzt ist.</param>
    ''' <param name="intAddVal">Anzahl der hochzuzählenden/runterzählenden Schritte.</param>
    ''' <param name="strPosOrNeg">Zählrichtung: 'POS' = nimer positiv hochzählen, 'NEG' = immer negativ von 0 runterzählen.</param>
    ''' <returns>Inter: reutrniert den neuen ID-Wert.</returns>
    ''' <seealso>AccessTools.bas - MyGetNewIDNo sowie ClassToolsDiv.UpdateCheckOutChangeLock mit gleicher Vorgehensweise</seealso>
    ''' <datecreated>11.03.2023</datecreated>
    ''' <version>EB 5.1</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Shared Function GetNewIDNum(ByVal cnn As System.Data.Common.DbConnection,
                                        ByVal strFldName As String,
                                        ByVal strTblName As String,
                                        Optional ByVal strCrit As String = "",
                                        Optional ByVal intMinNum As Integer = 0,
                                        Optional ByVal intAddVal As Integer = 1,
                                        Optional ByVal strPosOrNeg As String = "Pos") _
        As Integer
        ' The next number is built in Int64 and narrowed only at the end. CInt raises an
        ' OverflowException if the result falls outside the Integer range.
        Dim lngNewID As Int64
        Dim varCurID As Object
        Dim varTmpID As Object
        '--- SQL Select-String aufbauen
        '--- Select-String ist von Minimumquery durch Dlookup umgesetzt, daher Select Max...
        Dim strSQL As String = "SELECT " & CType(IIf(strPosOrNeg.ToUpper.Equals("POS"), "MAX", "MIN"), String) &
                                "(" & strFldName & ")" &
                                " FROM " & strTblName
        ' strFldName, strTblName and strCrit are pasted into the SQL text as given. They must be
        ' valid identifiers and a valid WHERE expression in the dialect of cnn.
        If Not String.IsNullOrEmpty(strCrit) Then
            strSQL += " WHERE " & strCrit
        End If
        ' The direction test ignores case, so "Pos", "POS" and "pos" behave the same. Any value
        ' other than POS or NEG builds a MIN query but then skips both branches, and the method
        ' returns 0.
        If strPosOrNeg.ToUpper = "POS" Then
            varCurID = clsDataSQLTools.DLookup(cnn, strSQL, 0)
            varTmpID = 0
            ' MAX over an empty table or an empty filter gives NULL. varTmpID = 0 is the
            ' replacement handed to DBNull2Value, so an empty table starts counting from 0. For
            ' example, a current maximum of 41 with intAddVal 1 gives 42.
            lngNewID = CLng(clsNullAndNothing.DBNull2Value(varCurID, varTmpID) + intAddVal)

            ' intMinNum 0 means no lower bound. Otherwise it acts as a floor: with a maximum of 41
            ' and intMinNum 100, the result is 100.
            If intMinNum <> 0 Then
                If lngNewID < intMinNum Then
                    lngNewID = intMinNum
                End If
            End If

        ElseIf strPosOrNeg.ToUpper = "NEG" Then
            ' The step is forced negative, so callers may pass a positive intAddVal for counting
            ' downward.
            If intAddVal > 0 Then
                intAddVal = -intAddVal
            End If
            varCurID = clsDataSQLTools.DLookup(cnn, strSQL, 0)
            varTmpID = 0
            ' In NEG mode the smallest existing value is read. A minimum of -5 with intAddVal 1
            ' (turned into -1) gives -6, and an empty table gives -1.
            lngNewID = CLng(clsNullAndNothing.DBNull2Value(varCurID, varTmpID) + intAddVal)

            ' intMinNum is mirrored to the negative side and used as a ceiling. With intMinNum 10
            ' and a computed -6, the bound becomes -10 and the result is -10.
            If intMinNum <> 0 Then
                If intMinNum > 0 Then
                    intMinNum = -intMinNum
                End If
                If lngNewID > intMinNum Then
                    lngNewID = intMinNum
                End If
            End If

        End If
        ' The value is read and then returned, and nothing is written to the table here. The
        ' caller stores the new row itself.
        Return CInt(lngNewID)
    End Function
#End Region


#Region "GetRegisteredApplicationOnFileExtension"

    ''' <summary>
    ''' Diese Funktion ruft die Anwendung ab, die zum Öffnen einer Datei mit der angegebenen Dateierweiterung in Windows registriert ist.<para/>
    ''' <example>Im Erfolgsfall enthält strRet_AppName den vollständigen Pfadnamen, z. B. ""D:\Programme\Microsoft Office\MSWord.exe"" der
    ''' Anwendung, ohne einen zugehörigen Parameter."</example>
    ''' </summary>
    ''' <param name="strFileExtension">Die Dateierweiterung, die Sie abrufen möchten, z. B. ".txt".<para/>
    ''' Diese kann auch ohne Punkt übergeben werden, z. B. "txt" - der Punkt wird automatisch ergänzt.</param>
    ''' <param name="strRet_AppName">[OUT] Pfad und AppName, der mit dieser Dateierweiterung ausgeführt wird,
    ''' wenn DialogReturn True ist. Wenn DialogReturn False ist, ist dies NULL.</param>
    ''' <param name="strFileFullPathForShell">Optional: Pfad sowie Filename (z.B. "D:\Temp\datei.txt") um das Shell-Open-Command aufzubauen.
    ''' Falls ein Pfad (Leerzeichen) enthält ist steht der Pfad automatisch bereits in Hochkommata.</param>
    ''' <param name="strRet_ShellOpenCmd">[OUT/OPTIONAL] Complete CommandLine ("D:\Anwendung.exe "D:\Verzeichnis\Datei.txt""),
    ''' welches bei Ausführung die Datei mit dem angegebenen Programm öffnet.</param>
    ''' <returns>Returns a Boolean value indicates whether the function succeeded or failed.</returns>
    ''' <datecreated>02.03.2009, 11:26</datecreated>
    ''' <version>EB 4.0</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Shared Function GetApplicationOnFileExtension(ByVal strFileExtension As String,
                                                         ByRef strRet_AppName As String,
                                                         Optional ByVal strFileFullPathForShell As String = "",
                                                         Optional ByRef strRet_ShellOpenCmd As String = "") _
        As Boolean
        Dim objReg As RegistryKey
        Dim objRegAppExt As RegistryKey
        Dim strAppExtension As String = ""
        Dim strAppExt As String = ""
        Dim strAppName As String = ""
        Dim intPosGapPreFileName As Integer

        Try
            ' "txt" and ".txt" are both accepted, because the registry keys under
            ' HKEY_CLASSES_ROOT always start with the dot. A Nothing extension throws here and
            ' ends in the outer Catch, which returns False.
            If Not (strFileExtension.StartsWith(".")) Then
                strAppExtension = "." & strFileExtension
            Else
                strAppExtension = strFileExtension
            End If

            Try
                objReg = Registry.ClassesRoot
                ' This is the first lookup step. The default value of HKCR\.ext names the file
                ' type, for example ".txt" to a type name. A missing key makes OpenSubKey return
                ' Nothing, and the next line then throws into the Catch.
                objRegAppExt = objReg.OpenSubKey(strAppExtension)
                strAppExt = objRegAppExt.GetValue(Nothing).ToString
                objRegAppExt.Close()
            Catch  'HKEY_CLASSES_ROOT
                ' Registry failures end silently with False and show no error dialog.
                ' strRet_AppName and strRet_ShellOpenCmd then keep whatever the caller passed in.
                Return False
            End Try
            Try
                ' This is the second lookup step. The file type's shell\open\command default value
                ' holds the full command line used to open such files.
                objRegAppExt = objReg.OpenSubKey(strAppExt & "\shell\open\command")
                strAppName = objRegAppExt.GetValue(Nothing).ToString
                objRegAppExt.Close()
            Catch
                Return False
            End Try

            ' Only an unquoted placeholder is cut off. C:\App\app.exe %1 becomes C:\App\app.exe. A
            ' command like "C:\App\app.exe" "%1" contains no " %1" sequence, so it is returned
            ' whole as the application name.
            intPosGapPreFileName = strAppName.IndexOf(" %1")
            If intPosGapPreFileName > 0 Then
                strAppName = strAppName.Substring(0, intPosGapPreFileName)
                strRet_AppName = strAppName
                ' The file path is wrapped in quote characters (Chr 34) so that paths with spaces
                ' stay one argument. The command is handed out only when a path was supplied.
                strAppName = strAppName & " " & Convert.ToChar(34) & strFileFullPathForShell & Convert.ToChar(34)
                If Not String.IsNullOrEmpty(strFileFullPathForShell) Then
                    strRet_ShellOpenCmd = strAppName
                End If
            Else
                ' Without a " %1" placeholder, the registry command line is passed through
                ' unchanged. Any other placeholders or switches in it stay in strRet_AppName.
                strRet_AppName = strAppName
                If Not String.IsNullOrEmpty(strFileFullPathForShell) Then
                    strRet_ShellOpenCmd = strAppName & " " & Convert.ToChar(34) & strFileFullPathForShell & Convert.ToChar(34)
                End If
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Diese Funktion ruft die Anwendung ab, die zum Öffnen einer Datei mit der angegebenen Dateierweiterung in Windows registriert ist.<para/>
    ''' <example>Im Erfolgsfall enthält strRet_AppName den vollständigen Pfadnamen, z. B. ""D:\Programme\Microsoft Office\MSWord.exe"" der
    ''' Anwendung, ohne einen zugehörigen Parameter."</example>
    ''' </summary>
    ''' <param name="strFileExtension">Die Dateierweiterung, die Sie abrufen möchten, z. B. ".txt".<para/>
    ''' Diese kann auch ohne Punkt übergeben werden, z. B. "txt" - der Punkt wird automatisch ergänzt.</param>
    ''' <param name="strRet_AppName">[OUT] Pfad und AppName, der mit dieser Dateierweiterung ausgeführt wird,
    ''' wenn DialogReturn True ist. Wenn DialogReturn False ist, ist dies NULL.</param>
    ''' <param name="strFileFullPathForShell">Optional: Pfad sowie Filename (z.B. "D:\Temp\datei.txt") um das Shell-Open-Command aufzubauen.
    ''' Falls ein Pfad (Leerzeichen) enthält ist steht der Pfad automatisch bereits in Hochkommata.</param>
    ''' <param name="strRet_ShellOpenCmd">[OUT/OPTIONAL] Complete CommandLine ("D:\Anwendung.exe "D:\Verzeichnis\Datei.txt""),
    ''' welches bei Ausführung die Datei mit dem angegebenen Programm öffnet.</param>
    ''' <returns>Returns a Boolean value indicates whether the function succeeded or failed.</returns>
    ''' <datecreated>20.07.2021</datecreated>
    ''' <version>EB 5.1</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Function GetRegisteredApplicationOnFileExtensionCOM(strFileExtension As String,
                                                           ByRef strRet_AppName As String,
                                                           Optional ByVal strFileFullPathForShell As String = "",
                                                           Optional ByRef strRet_ShellOpenCmd As String = "") _
        As Boolean
        Return GetApplicationOnFileExtension(strFileExtension, strRet_AppName, strFileFullPathForShell, strRet_ShellOpenCmd)
    End Function
#End Region

#Region "RunAs"

    Public Sub RunAs(Optional strUsrName As String = "",
                     Optional strProgramCmdLine As String = "",
                     Optional strDomainName As String = "")

        Dim ps As System.Diagnostics.Process
        Dim strUsr As String
        Dim strCmd As String
        Dim intPosBackslash As Integer

        If String.IsNullOrEmpty(strUsrName) Then
            strUsrName = InputBox("User-Name für RunAs eingeben")
        End If
        If String.IsNullOrEmpty(strUsrName) Then
            Exit Sub
        End If
        intPosBackslash = strUsrName.IndexOf("\")
        If intPosBackslash > 0 Then
            strDomainName = strUsrName.Substring(0, intPosBackslash)
            strUsrName = strUsrName.Substring(intPosBackslash + 1)
        End If

        If String.IsNullOrEmpty(strProgramCmdLine) Then
            Dim F As New clsFileDialogs
            F.OpenFileFromDialog("",
                                 "exe-Datei für RunAs auswählen",
                                 "",
                                 "exe-Files|*.exe",
                                 False,
                                 "")
            strProgramCmdLine = F.DialogReturn
            If Not String.IsNullOrEmpty(strProgramCmdLine) Then
                ' The chosen exe and the typed arguments are joined with a space. Empty arguments
                ' leave a trailing space.
                Dim strArgs As String = InputBox("Optional Argumente für die ausgeählte exe" & vbCrLf & strProgramCmdLine)
                strProgramCmdLine = strProgramCmdLine & " " & strArgs
            End If
        End If

        ' The method leaves without a message when either prompt was cancelled, or when the
        ' command line is only an empty pair of quotes.
        If String.IsNullOrEmpty(strProgramCmdLine) OrElse strProgramCmdLine.Equals("""""") Then
            Exit Sub
        End If
        ' runas.exe takes the program and its arguments as one argument, so the whole line is
        ' quoted. C:\x\a.exe -v becomes "C:\x\a.exe -v". A line that already starts with a quote
        ' is left as it is.
        If Not strProgramCmdLine.StartsWith("""") Then
            strProgramCmdLine = """" & strProgramCmdLine & """"
        End If

        ps = New System.Diagnostics.Process()
        ' No password is passed. runas.exe asks for it in its own console window.
        ps.StartInfo.FileName = "runas.exe"

        strUsr = ""
        If Not String.IsNullOrEmpty(strDomainName) Then
            strUsr = strDomainName & "\"
        End If
        strUsr &= strUsrName
        strUsr = "/user:" & """" & strUsr & """"
        strCmd = strUsr & " " & strProgramCmdLine
        ps.StartInfo.Arguments = strCmd

        ps.Start()

    End Sub
#End Region


#Region "GetNumListDataTbl"

    ''' <summary>
    ''' Create DataTable with single column of numbers for a given NumberList
    ''' </summary>
    ''' <param name="intMinVal">Minimal value ( >= 0 )</param>
    ''' <param name="intMaxVal">Maximal value ( > intMinVal )</param>
    ''' <param name="strColNameID"></param>
    ''' <param name="strColNameCaption"></param>
    ''' <returns>Datatable</returns>
    ''' <datecreated>11.06.2018, 23:54</datecreated>
    ''' <history>
    ''' dd.mm.yyyy   [beschreibung]    [alpha.name]
    ''' </history>
    Public Shared Function GetNumListDataTbl(intMinVal As Integer,
                                             intMaxVal As Integer,
                                             Optional strColNameID As String = "ID",
                                             Optional strColNameCaption As String = "Wert") As DataTable
        Dim dt As DataTable
        dt = clsDataSQLTools.CreateDataTableDfn(New Object() {strColNameID, GetType(Integer),
                                               strColNameCaption, GetType(Integer)}, "", "", "")
        ' Both bounds are included, and ID and caption hold the same number. 1 to 3 gives the rows
        ' (1,1), (2,2) and (3,3). A minimum above the maximum gives an empty table.
        For i As Integer = intMinVal To intMaxVal
            dt.Rows.Add(New Object() {i, i})
        Next
        Return dt

    End Function
#End Region


#Region "TranslateValue"

    ''' <summary>
    ''' Evaluates an passed object and returns an translated object. The translated value depends on an passed set of paired key-value items according to SQ-Case.<br/>
    ''' Precondition: Always provide an even number of parameters in  <strong>vValPairArr</strong>of type object, including the following parameter(s)!<para/>
    ''' <example>Example of usage - <strong>blnTrueFalse = True</strong> will be translated into German text "Deutsch". 
    ''' <code src="TranslateValue(blnTrueFalse, True, "Deutsch", False, "Englisch")"</code>
    ''' </example>
    ''' </summary>
    ''' <param name="vSrcVal">Variant with value or object.</param>
    ''' <param name="vValPairArr">Array with key-Value-pairs of type object.</param>
    ''' <returns>Object: translated value</returns>
    ''' <remarks></remarks>
    ''' <datecreated>03.07.2023, 05:00</datecreated>
    ''' <version>EB 5.1</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Shared Function TranslateValue(ByVal vSrcVal As Object, ByVal ParamArray vValPairArr() As Object) As Object
        '+++ Methoden-Zweck:   Translates a src-value into a mapping key-value from Case-SQL-like key values in the <vValPairArr>  
        '+++                   Preconditions: Always provide an even number of parameters of type object, including the following parameter(s)!
        '+++
        '+++ Argumente:
        '+++ Name        I/O  Typ      Zweck/Bedeutung
        '+++ vSrcVal     I/_  Variant  Variant with value or object
        '+++ vValPairArr I/_  Object[] Array with key-Value-pairs
        '+++
        '+++ Rückgabecode:                     Bedeutung: Object
        '+++
        '+++ <ErrGrp=CNSW00003/>
        Dim intPairFldIdx As Integer
        Dim objTranslatedVal As Object

        ' The source value is the preset result, so a value without a matching key comes back
        ' unchanged.
        objTranslatedVal = vSrcVal
        If vSrcVal IsNot Nothing Then
            ' The arguments are read in pairs: even indexes are keys and odd indexes are results.
            ' For TranslateValue(True, True, "Deutsch", False, "Englisch"), UBound is 3 and the
            ' loop visits indexes 0 and 2. Index 0 matches, so "Deutsch" is returned. The pair
            ' count must be even, because a matching key in the last slot would read a result
            ' index past the end of the array.
            For intPairFldIdx = 0 To UBound(vValPairArr) Step 2
                ' The key's own Equals decides the match, so the types must agree. A boxed Integer
                ' 1 does not equal a boxed Long 1, and a String "1" does not equal the number 1.
                If vValPairArr(intPairFldIdx).Equals(vSrcVal) Then
                    objTranslatedVal = vValPairArr(intPairFldIdx + 1)
                    Exit For
                End If
            Next
        Else
            ' A Nothing source cannot call Equals, so it is compared by reference. It matches only
            ' a key that is itself Nothing, and the first such pair wins.
            For intPairFldIdx = 0 To UBound(vValPairArr) Step 2
                If vValPairArr(intPairFldIdx) Is Nothing Then
                    objTranslatedVal = vValPairArr(intPairFldIdx + 1)
                    Exit For
                End If
            Next
        End If

        Return objTranslatedVal
    End Function
#End Region

#Region "Search all Files in directory for a text part in the line"

    ''' <summary>
    ''' Prüft alle Textdateien in einem angegeben Verzeichnis, ob in Zeilen der Dateien ein eingegebener Suchtext im Textteil vorhanden ist.
    ''' Es wird ein CSV-Protokoll erstellt, in welchem jede Zeile in jeder Datei protokolliert. <para/>
    ''' <example>Beispiel: <code>aufruf</code></example>
    ''' </summary>
    ''' <param name="strTextFilesSrcDir">Pfad des sourceverzeichnisses in welchem die Dateien geprüft werden.</param>
    ''' <param name="strSearchForText">Text der in jeder Zeile jeder Datei überprüft werden soll.</param>
    ''' <param name="strFileNameSearchPattern">Namens-Suchpattern, welches verwendet werden kann, um in nur bestimmten Dateien eines Verzeichnisses zu suchen.
    ''' Default = Alle Dateien.</param>
    ''' <param name="strLogFileFullPath">Pfad sowie Dateiname des Protokolls.
    ''' Wird hier nichts angegebne, wird in das Unterverzeichnis source\!Log\Logyyyymmdd-hhnnss.csv geschrieben.<para/>
    ''' Es bleibt zu beachten, dass wenn eine relative Pfadangabe gemacht wird, dann wird der Pfad relativ zum aktuellen Arbeitsverzeichnis 
    ''' des Programms erstellt und nicht relativ zum Sourcepfad!</param>
    ''' <seealso></seealso>
    ''' <datecreated>30.12.2022, 21:23</datecreated>
    ''' <version>EB 5.1</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Sub SearchAllFilesInDirForTextInLine(
                        ByVal strTextFilesSrcDir As String,
                        ByVal strSearchForText As String,
                        Optional ByVal strFileNameSearchPattern As String = "",
                        Optional ByVal strLogFileFullPath As String = "")
        Dim strFiles() As String
        Dim strLine As String
        Dim sb As New System.Text.StringBuilder
        Try
            ' An empty pattern is widened to "*" so that every file in the folder is searched.
            If String.IsNullOrEmpty(strFileNameSearchPattern) Then
                strFileNameSearchPattern = "*"
            End If
            ' GetFiles without SearchOption looks at the top folder only. Subfolders are not
            ' searched, including the default "!Log" folder, so earlier logs are not searched
            ' again.
            strFiles = System.IO.Directory.GetFiles(strTextFilesSrcDir, strFileNameSearchPattern)
            Dim intLine As Integer
            For Each strFilePath As String In strFiles
                Using objReader As System.IO.StreamReader = System.IO.File.OpenText(strFilePath)
                intLine = 0
                ' --- Read the first line of text
                While objReader.Peek() >= 0
                    ' Line numbers start at 1, counted as lines are read.
                    intLine += 1
                    strLine = objReader.ReadLine()
                    ' Contains is ordinal and case-sensitive. An empty search text matches every
                    ' line, and Nothing raises an exception that ends in the Catch.
                    If strLine.Contains(strSearchForText) Then
                        Dim sbLine As String = ""
                        sbLine = """" & System.IO.Path.GetFileName(strFilePath) & """;" & intLine.ToString & ";""" & strLine.Replace("""", """""") & """"
                        Debug.Print(sbLine)
                        sb.AppendLine(sbLine)
                    End If
                End While
                objReader.Close()
                End Using
            Next
            If String.IsNullOrEmpty(strLogFileFullPath) Then
                ' Without a log path, the log goes to a "!Log" subfolder of the searched folder.
                ' The file is named from the current time, using a 24-hour clock, so each run
                ' writes a new file.
                strLogFileFullPath = Path.Combine(strTextFilesSrcDir, "!Log", "Log" & Now.ToString("yyyyMMdd-HHmmss") & ".csv")
            End If
            Dim strDirName As String = System.IO.Path.GetDirectoryName(strLogFileFullPath)
            If strDirName <> "" AndAlso Not IO.Directory.Exists(strDirName) Then
                IO.Directory.CreateDirectory(strDirName)
            End If
            ' The log is written even when nothing matched, which leaves an empty file. An
            ' existing file at an explicit path is overwritten, not appended.
            My.Computer.FileSystem.WriteAllText(strLogFileFullPath, sb.ToString, False)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

#End Region


#Region "Compare two Files"

    ''' <summary>
    ''' Vergleicht den Inhalt von 2 Dateien und gibt sowohl True als auch False zurück,
    ''' wenn diese Dateien gleich sind. Sind die Dateien ungleich, wird als Nächstes überprüft, ob die Anzahl
    ''' der Bytes, die als Dbl-Wert in der hex-Wert der Datei vorhanden sind, ungleich ist.
    ''' Sind die Byte-Anzahl nicht gleich, gibt die Funktion False zurück.
    ''' Ist die Byte-Anzahl gleich,werden die Bytes in den einzelnen Dateien miteinander
    ''' verglichen, indem die BinaryReader-Objekte verwendet werden.<para/>
    ''' Die beiden Dateien werden als Argumente übergeben und ein boolescher Wert wird zurückgegeben,
    ''' der anzeigt, ob die Dateien gleich sind oder nicht.
    ''' </summary>
    ''' <param name="strFile1Path">Path and name of file No. 1</param>
    ''' <param name="strFile2Path">Path and name of file No. 2</param>
    ''' <returns>Boolean: True = Files are equal, False = Files aren't equal.</returns>
    ''' <seealso></seealso>
    ''' <datecreated>14.07.2023, 13:00</datecreated>
    ''' <version>EB 5.1</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Function FilesAreEqual(
                        ByVal strFile1Path As String,
                        ByVal strFile2Path As String) As Boolean
        ' Identical path strings count as equal without opening anything. This also avoids opening
        ' one file twice.
        If strFile1Path = strFile2Path Then
            Return True
        End If

        Dim intFile1Byte As Integer
        Dim intFile2Byte As Integer
        ' Both files are opened for reading only, and other processes may keep reading or writing
        ' them. Missing or locked files raise an exception, which reaches the caller.
        Dim fs1 As FileStream = New FileStream(strFile1Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim fs2 As FileStream
        Try
            fs2 = New FileStream(strFile2Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Catch
            fs1.Close()
            Throw
        End Try

        ' Nur wenn beide Dateien die gleiche Anzahl Bytes besitzen, können
        ' sie miteinander identisch sein. (gleiche File-Size)
        If fs1.Length <> fs2.Length Then
            ' Das Dateihandle schließen.
            fs1.Close()
            ' Files of different length cannot be equal, so no byte is read in that case.
            fs2.Close()
            ' Die Dateien sind nicht identisch.
            Return False
        End If

        ' Jetzt prüfen jedes Byte auf Ungleichheit, sobald die erste Unterschied auftritt, wird die Loop beendet.

        Do
            ' Lesen eines Byte aus der Datei 1.
            intFile1Byte = fs1.ReadByte
            ' Lesen eines Byte aus der Datei 2.
            intFile2Byte = fs2.ReadByte
            ' Prüfung auf Ungleichheit.
        Loop While intFile1Byte = intFile2Byte AndAlso intFile1Byte <> -1

        ' Datei handle schließen.
        fs1.Close()
        ' The loop stops at the first differing byte or when both streams return -1 at the end.
        ' Both lengths are equal, so they reach -1 together, and the difference is 0 only after a
        ' full match. Two empty files read -1 at once and count as equal.
        fs2.Close()

        ' Rückgabe, wenn beide Files vollständig gelesen und ident sind INTFILE1BYTE und INTFILE2BYTE gleich.
        ' Der Test dieser Bedingung gibt decision back to the calling routine through the function procedure. 
        Return intFile1Byte - intFile2Byte = 0
    End Function
#End Region


#Region "Wait a While"

    ''' <summary>
    ''' Wartet eine Zeit lang, inde Millisekunden in der Pause angegeben wird <strong>intWait_ms</strong> bis diese ausgeführt/beendet wird.
    ''' Im Parameter <strong>blnDoEvents</strong> kann angegeben werden, ob (True, Default) 
    ''' bzw ob nicht (False) Application.EventDoEvents ausgelöst wird.
    ''' </summary>
    ''' <param name="intWait_ms">Zeit, welches zu Warten ist (in ms).</param>
    ''' <param name="blnDoEvents">Option, ob Application.EventDoEvents ausgelöst wird (Default= True).</param>
    ''' <version>EB 4.0</version>
    ''' <history>
    ''' 05.02.2018   EB 4.0    [Inline-Doc + Code-Clean-up]
    ''' </history>
    Public Shared Sub WaitAWhile(ByVal intWait_ms As Integer, Optional blnDoEvents As Boolean = True)
        '+++ Methoden-Zweck:   Wartet eine Zeit lang, inde Millisekunden in der Pause
        '+++                   angegeben wird, bis dies ausgeführt/beendet wird.
        '+++
        '+++ Argumente:
        '+++ Name         I/O  Typ     Zweck/Bedeutung
        '+++ intWait_ms   I/_  Integer Zeitdauer (in ms), for welche Pause gilt
        '+++
        '+++ Rückgabecode:
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 22.03.2000  Grunddeklaration
        '+++ =======================================================================================================
        Dim lngCompareTime As Long = intWait_ms
        ' The wait ends once elapsed time is strictly greater than intWait_ms, so 100 returns
        ' after at least 101 ms. Zero waits until the first millisecond has passed, and a negative
        ' value returns after one pass.
        Dim objStopWatch As New Stopwatch
        objStopWatch.Start()
        While True
            If blnDoEvents Then
                ' DoEvents lets queued window messages, including clicks and timer ticks, run
                ' during the wait. Handlers can therefore re-enter the calling code before this
                ' method returns. With blnDoEvents False, the UI stays frozen for the whole wait.
                Windows.Forms.Application.DoEvents()
            End If
            If objStopWatch.ElapsedMilliseconds > lngCompareTime Then
                Exit While
            End If
        End While
        objStopWatch.Stop()
        objStopWatch = Nothing
    End Sub


    ''' <summary>
    ''' Wartet eine Zeit lang, inde Millisekunden in der Pause angegeben wird <strong>intWait_ms</strong> bis diese ausgeführt/beendet wird.
    ''' Im Parameter <strong>blnDoEvents</strong> kann angegeben werden, ob (True, Default) 
    ''' bzw ob nicht (False) Application.EventDoEvents ausgelöst wird.
    ''' </summary>
    ''' <param name="intWait_ms">Zeit, welches zu Warten ist (in ms).</param>
    ''' <param name="blnDoEvents">Option, ob Application.EventDoEvents ausgelöst wird (Default= True).</param>
    ''' <version>EB 5.1</version>
    ''' <datecreated>20.07.2021</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Sub WaitAWhileCOM(ByVal intWait_ms As Integer, Optional blnDoEvents As Boolean = True)
        WaitAWhile(intWait_ms, blnDoEvents)
    End Sub
#End Region


    ''' <summary>
    ''' Gets the MS Office Access or ... Installation-Path (e.g. C:\Programme\MS-Office12\MSACCESS.EXE)
    ''' </summary>
    ''' <param name="strProgId">Name of the PROGID (<strong>"Access.Application"</strong> for MS Access App)</param>
    ''' <param name="strExeName">Name of the EXE (<strong>"Excel.exe"</strong> für MS Excel exe file)</param>
    ''' <returns><strong>String</strong> with the complete path with the name of the application e.g. C:\Programme\MS-Office12\MSACCESS.EXE</returns>
    ''' <version>EB 4.4</version>
    ''' <datecreated>30.03.2020  , 02:30</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Function GetOfficeAppPath(Optional ByVal strProgId As String = "Access.Application",
                                     Optional ByVal strExeName As String = "MSACCESS.EXE") _
                  As String

        Try
            Dim localKey As Microsoft.Win32.RegistryKey
            Dim key As Microsoft.Win32.RegistryKey = Nothing
            Dim strGUID As String = ""
            Dim strFilePath As String = ""
            Dim intEndPos As Integer = 0

            localKey = Microsoft.Win32.Registry.LocalMachine
            ' The ProgID's CLSID default value gives the class GUID, and that GUID's LocalServer32
            ' default value gives the server command line. A missing key makes OpenSubKey return
            ' Nothing, the next GetValue throws, and the method returns "". A 32-bit process reads
            ' HKLM through the WOW64 registry view.
            key = localKey.OpenSubKey("Software\Classes\" + strProgId + "\CLSID")
            strGUID = key.GetValue("").ToString
            key.Close()
            key = localKey.OpenSubKey("Software\Classes\CLSID\" + strGUID + "\LocalServer32")

            strFilePath = key.GetValue("").ToString
            key.Close()

            ' The command line usually carries switches after the exe, which are cut off here. The
            ' search ignores case. For C:\Office\MSACCESS.EXE /Automation, the name is found at
            ' position 10 and its length is 12, so the first 22 characters,
            ' C:\Office\MSACCESS.EXE, are kept.
            intEndPos = strFilePath.ToUpper.IndexOf(strExeName.ToUpper)
            If intEndPos < 0 Then Return ""
            strFilePath = strFilePath.Substring(0, intEndPos + strExeName.Length)

            Return strFilePath.Trim()

        Catch
            Return ""

        End Try
    End Function


#Region "FindProcess"

    ''' <summary>
    '''Gibt die Proczess-ID eines durch den Prozess-Name-String gesuchten laufenden Proccess ID <strong>strProcessName</strong> zurück.
    ''' Der Suchstring muss eindeutig sein und pro Treffer kann auch nur eine ProzessID zurückgegeben werden.<para/>
    ''' In <strong>strCommandLineConatins</strong> kann optional ein Teil-String der gesamten Kommandozeile als String
    ''' in der Prozess-Commandline vorhanden sein kann.<para/>
    ''' Dies kann verwendet werden, um mehrere Prozesse mit gleichem Namen zu suchen.
    ''' </summary>
    ''' <param name="strProcessName">Eindeutiger Prozess-String, bei welchem die Programm-ID zuürckgegeben werden soll.<para/>
    ''' Kann auch die vollständige Kommandozeile übergeben werden.<para/>
    ''' </param>
    ''' <param name="strCommandLineContains">String-Teil der Commandline, welcher in der Process-Commandline-Zeile enthalten ist bzw. entahlten sein muss.<br/>
    ''' Default = "".</param>
    ''' <param name="strMainWindowTitleLike">Wildcard-String, welches im Anfangszustand dem Wert "*" für beliebige Elemenet oder einen Fensternamen enthält.
    ''' Ansonsten kann der Hauptfenstername ab der ersten Position des Strings auf einen Teilstring überprüft werden.
    ''' Wird hier kein Wert oder im Default-Format eingegeben, wird ""nicht"" auf den Fenster-Titelname geprüft.</param>
    ''' <param name="dtmMinProcCreationDate">(OPT) Option um zu überprüfen, ob die Process-Creation-Date unter einem bestimmten Datum liegt.</param>
    ''' <param name="intExcludeThisProcessID">(OPT) ProzessID, welche bei der Suche "ausgeblendet" wird.</param>
    ''' <returns>ProcessID als Integer oder 0 bei Nicht-Vorhanden-Sein oder -1 im Fehlerfall.</returns>
    ''' <version>EB 5.x</version>
    ''' <datecreated>02.10.2023, 16:58</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    ''' <datecreated>01.09.2023, 13:00</datecreated>
    Public Function FindProcess(strProcessName As String,
                                Optional ByVal strCommandLineContains As String = "",
                                Optional strMainWindowTitleLike As String = "*",
                                Optional dtmMinProcCreationDate As DateTime = #1/1/1900#,
                                Optional ByVal intExcludeThisProcessID As Integer = 0
                                ) As Integer
        '+++ findet laufenden Proccess ID <strong>strProcessName<strong>, einen String als strCommandLine auch einen String als Process-Commandand enthalten kann.
        '+++                   Dies kann verwendet werden, um mehrere Prozesse mit gleichem Namen zu suchen.
        '+++ Argumente:
        '+++ Name               I/O  Typ      Zweck/Bedeutung
        '+++ strProcessName     I/_  String   strProcessName used to find the ProcessID
        '+++                                  Prozessname am treffendsten ist, dass der Prozessname der Processname ist, welcher laufend ist.
        '+++ strCommandLineContains I/_ String optionale Angabe von Commandline-String, welcher in Commandangabe enthalten sein muss.
        '+++
        '+++ Rückgabecode:           Bedeutung: Integer - Proccess-ID ... 0 if Nothing
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 05.01.2019  Neuerstellung
        '+++ =======================================================================================================
        Dim objSearcher As System.Management.ManagementObjectSearcher
        Dim intProcID As Integer
        Dim dtmProcStart As DateTime

        Try
            strCommandLineContains = If(strCommandLineContains, "")
            If String.IsNullOrEmpty(strMainWindowTitleLike) Then
                strMainWindowTitleLike = "*"
            End If
            ' Win32_Process.Name is the image name with its extension, for example "notepad.exe",
            ' and it must match in full. Backslashes and single quotes are escaped so the name
            ' stays one WQL string literal. A Nothing name becomes "" and finds nothing.
            objSearcher = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Process WHERE Name='" & If(strProcessName, "").Replace("\", "\\").Replace("'", "\'") & "'")
            intProcID = 0
            ' --- Fall da laufender objProcess gefunden
            For Each objProcess As System.Management.ManagementObject In objSearcher.Get
                ' intProcID holds the current candidate. It is reset to 0 on every rejection, so
                ' leaving the loop without a match returns 0.
                intProcID = CInt(objProcess("ProcessID"))
                ' A PID to exclude, such as the caller's own process, is skipped before any
                ' further lookup.
                If intExcludeThisProcessID = intProcID Then
                    ' --- auszublendende ProcessID wird übersprungen
                    intProcID = 0
                    Continue For
                Else
                    ' A process that ends between the WMI query and this call, or whose StartTime
                    ' cannot be read for access reasons, raises an exception. That ends the whole
                    ' search with -1 rather than skipping the entry.
                    Dim proc As System.Diagnostics.Process = Process.GetProcessById(intProcID)

                    ' WMI can return no CommandLine for processes of other sessions or users. ""
                    ' is used then, which matches only an empty strCommandLineContains.
                    Dim cmdLine As String = CStr(If(objProcess("CommandLine"), ""))
                    dtmProcStart = proc.StartTime
                    Debug.Print(cmdLine & "    " & dtmProcStart.ToString("o"))
                    ' All three filters must hold. The command-line test ignores case, and an
                    ' empty part matches any line. The title uses the VB Like operator, so the
                    ' default "*" also matches an empty title. The start time must be at or after
                    ' dtmMinProcCreationDate, and the 1900 default admits every process.
                    If cmdLine.ToUpper.Contains(strCommandLineContains.ToUpper) AndAlso
                        proc.MainWindowTitle Like strMainWindowTitleLike AndAlso
                        dtmProcStart >= dtmMinProcCreationDate Then
                        ' The first matching process wins. Later processes with the same name are
                        ' not inspected, so the order WMI returns them in decides which PID is
                        ' returned.
                        Exit For
                    Else
                        intProcID = 0
                        Continue For
                    End If
                End If
            Next
            Return intProcID

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            ' -1 separates a failure from 0, which means no matching process was found.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Gibt eine Liste (DataTable) aller laufenden Prozesse mit dem Prozess-Namen <strong>strProcessName</strong> zurück.<para/>
    ''' Je Prozess werden ProcID, ProcName, CmdLine, MainWindow, Start und SessionID geliefert.
    ''' </summary>
    ''' <param name="strProcessName">Prozess-Name, nach welchem gesucht wird.<para/>
    ''' </param>
    ''' <param name="intExcludeThisProcessID">(OPT) ProzessID, welche bei der Suche "ausgeblendet" wird.</param>
    ''' <returns>DataTable mit den gefundenen Prozessen oder Nothing im Fehlerfall.</returns>
    ''' <version>EB 5.1</version>
    ''' <datecreated>02.10.2023, 17:10</datecreated>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Function GetProcessList(strProcessName As String,
                                   Optional ByVal intExcludeThisProcessID As Integer = 0
                                   ) As Data.DataTable
        '+++ listet laufende Prozesse mit dem Namen strProcessName auf.
        '+++ Argumente:
        '+++ Name               I/O  Typ      Zweck/Bedeutung
        '+++ strProcessName     I/_  String   strProcessName used to find the processes
        '+++ intExcludeThisProcessID I/_ Integer ProcessID, welche nicht in die Liste aufgenommen wird
        '+++
        '+++ Rückgabecode:           Bedeutung: DataTable - Liste der gefundenen Prozesse
        '+++
        '+++ <ErrGrp=???/>
        '+++ =======================================================================================================
        '+++ ÄNDERUNGSSTAND
        '+++ Datum:      Beschreibung der Änderungen:
        '+++ 05.01.2019  Neuerstellung
        '+++ =======================================================================================================
        Dim dt As DataTable
        Dim objSearcher As System.Management.ManagementObjectSearcher
        Dim intProcID As Integer
        Dim dtmProcStart As DateTime

        Try
            dt = clsDataSQLTools.CreateDataTableDfn(
                    New Object() {"ProcID", GetType(Integer),
                    "ProcName", GetType(String),
                    "CmdLine", GetType(String),
                    "MainWindow", GetType(String),
                    "Start", GetType(DateTime),
                    "SessionID", GetType(Integer)
                    }, "", "", "")
            ' The same name query as in FindProcess is used: the exact image name with extension,
            ' escaped for WQL.
            objSearcher = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Process WHERE Name='" & If(strProcessName, "").Replace("\", "\\").Replace("'", "\'") & "'")
            intProcID = 0
            ' --- Fall da laufender objProcess gefunden
            For Each objProcess As System.Management.ManagementObject In objSearcher.Get
                intProcID = CInt(objProcess("ProcessID"))
                ' The excluded PID is left out entirely, so it never appears as a row.
                If intExcludeThisProcessID = intProcID Then
                    ' --- auszublendende ProcessID wird übersprungen
                    Continue For
                Else
                    Dim proc As System.Diagnostics.Process = Process.GetProcessById(intProcID)

                    Dim cmdLine As String = CStr(If(objProcess("CommandLine"), ""))
                    dtmProcStart = proc.StartTime
                    Debug.Print(cmdLine & "    " & dtmProcStart.ToString("o"))
                    ' The values must follow the column order given in CreateDataTableDfn above:
                    ' ProcID, ProcName, CmdLine, MainWindow, Start, SessionID.
                    dt.Rows.Add(New Object() {intProcID, proc.ProcessName, cmdLine, proc.MainWindowTitle, dtmProcStart, proc.SessionId})
                End If
            Next
            Return dt

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function
#End Region


#Region "OpenScreenKeyboard + CopyToClipboard"

    ''' <summary>
    ''' Öffnet die Bildschirmtastatur (osk.exe) über die 64-Bit-Kommandozeile (Sysnative).
    ''' </summary>
    ''' <version>EB 4.0</version>
    ''' <history>
    ''' tt.mm.yyyy   NET-Serie:    [...beschreibung...]       "login.name"
    ''' </history>
    Public Sub OpenScreenKeyboard()
        '+++ Methoden-Zweck:   Öffnet die Bildschirmtastatur (osk.exe).
        '+++
        '+++ <ErrGrp=???/>
        Try
            ' SysWOW64 - Makes Visual Basic program able to be called in 64-Bit Version 
            '   -> osk is only in System32 (not in Sysnative) ...   Dialoge: 
            ' https://stackoverflow.com/questions/54417311/open-touch-keyboard-development-project
            ' https://docs.microsoft.com/en-us/windows/win32/api/shellapi/nf-shellapi-shell_notifyiconw
            Dim cmd As String = System.Environment.ExpandEnvironmentVariables("%WINDIR%\Sysnative\cmd.exe /c osk.exe")
            ' Sysnative is a folder alias that only 32-bit processes on 64-bit Windows can see. It
            ' lets such a process start the 64-bit cmd.exe, which finds osk.exe in the real
            ' System32. In a 64-bit process the alias does not exist, the Shell call fails, and
            ' the error is displayed. Wait is False, so the call returns right after starting.
            Shell(cmd, AppWinStyle.MinimizedFocus, False)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
        End Try
    End Sub

    ''' <summary>
    ''' Execute the Screen-Keyboard (OSK.exe) in the System32-dir.
    ''' Thats important for Visual-Studio (VB and C#) VB-Projects and running
    ''' as Standard-App in 64-bit OS which is located in the 
    ''' C:\Windows\SysWOW64-directory (that directory includes only 32-bit Processes stated as on 2020)
    ''' </summary>
    ''' <history>
    ''' dd.mm.yyyy   [beschreibung]    [alpha.name]
    ''' </history>
    Public Sub OpenScreenKeyboardCOM32()
        Dim strCmd As String = "C:\Windows\System32\osk.exe"

        ' COM call from 64-Bit (SysWOW64) to 32-Bit (System32) directory
        ' Permit Access disable the "Wow64FsRedirection" and turn on after the access for the 32-System32-directory access
        Dim OldValue As Long
        ' A 32-bit Windows has no file system redirection, so the path is started directly.
        If Environment.Is64BitOperatingSystem Then
            ' Redirection applies per thread. It is switched off only around Process.Start, so
            ' that the System32 path reaches the real folder instead of SysWOW64, and it is
            ' switched on again right after. If switching off fails, nothing starts and no error
            ' is raised.
            If Wow64DisableWow64FsRedirection(OldValue) = True Then
                System.Diagnostics.Process.Start(strCmd)
                Wow64EnableWow64FsRedirection(OldValue)
            End If
        Else
            ' os is 32 bit
            System.Diagnostics.Process.Start(strCmd)
        End If
    End Sub

    ''' <summary>
    ''' These kernel32 entry points are resolved at the first call. They exist on 64-bit Windows,
    ''' and the call above is guarded by Is64BitOperatingSystem.
    ''' </summary>
    Private Declare Function Wow64DisableWow64FsRedirection Lib "kernel32" (ByRef oldvalue As Long) As Boolean
    Private Declare Function Wow64EnableWow64FsRedirection Lib "kernel32" (ByRef oldvalue As Long) As Boolean

    Public Sub ClipboardSetText(ByVal strText As String)
        ' The Clipboard API needs an STA thread, and calling it from an MTA thread raises a
        ' ThreadStateException. A Nothing or empty strText raises an ArgumentNullException.
        My.Computer.Clipboard.SetText(strText)
    End Sub

    Public Function ClipboardGetText() As String
        ' Returns "" when the clipboard holds no text format. Like SetText, it needs an STA
        ' thread.
        Return My.Computer.Clipboard.GetText()
    End Function

#End Region



    ''' <summary>
    ''' This is the result of SetFlagToTrue. Only SetToTrue allows the holder to reset the flag
    ''' through SetFlagToFalse.
    ''' </summary>
    Public Enum SetFlagToTrueRetEnum As Integer
        WasTrueYet = 1
        SetToTrue = 3
    End Enum


End Class
#Region "Historie"
' 03.01.2024  findet laufenden Proccess ID <strong>strProcessName<strong>, einen String als strCommandLine auch einen String als Process-Commandand enthalten kann.
'             Dies kann verwendet werden, um mehrere Prozesse mit gleichem Namen zu suchen.
#End Region
