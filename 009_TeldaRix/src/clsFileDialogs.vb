' Wraps the standard Windows Forms open-file, save-file and folder-browser dialogs for COM
' callers. Each method sets up its dialog from optional arguments, shows it modally and returns
' the chosen path, or "" if the user does not confirm with OK. The same value is also stored in
' _DialogReturn, so a caller can read DialogReturn after the call. If any step throws, the
' exception is passed to DisplayError and strRetOnError is both returned and stored.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsEnums

<ComClass()>
Public Class clsFileDialogs

    ''' <summary>
    ''' COM clients can only create the class through a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Holds the result of the most recent dialog call, from whichever method ran last. Every path
    ''' overwrites it: the path on OK, "" on cancel, strRetOnError on an exception.
    ''' </summary>
    Private _DialogReturn As String = ""
    <ComVisible(True)>
    ReadOnly Property DialogReturn As String
        Get
            Return _DialogReturn
        End Get
    End Property

    <ComVisible(True)>
    Function OpenFileFromDialog(Optional strInitialDir As String = "", Optional strDialogTitle _
                                As String = "Datei auswählen...", Optional strDftFileName As _
                                String = "", Optional strFilter As String = _
                                "All files (*.*)|*.*", Optional blnMultiSelect As Boolean = False, _
                                Optional strRetOnError As String = "") As String
        'Opens a dialog form to select 1 - n files. All multiple selected file names are handed back
        'in a String delimited by |
        Dim myOFD As New OpenFileDialog()
        Dim strRet As String = ""
        Dim intI As Integer

        Try
            myOFD.Multiselect = blnMultiSelect
            myOFD.Title = strDialogTitle
            myOFD.CheckPathExists = True
            myOFD.CheckFileExists = True
            ' An empty string keeps the dialog's own default directory. A Nothing argument makes
            ' .Length throw, and the Catch turns that into strRetOnError.
            If strInitialDir.Length > 0 Then
                myOFD.InitialDirectory = strInitialDir
            End If
            If strDftFileName.Length > 0 Then
                myOFD.FileName = strDftFileName
            End If
            ' The filter must be "description|pattern" pairs; a malformed filter throws, which the
            ' Catch handles.
            myOFD.Filter = strFilter

            ' ShowDialog blocks until the user closes the dialog; any result other than OK yields
            ' "".
            If myOFD.ShowDialog = DialogResult.OK Then
                If myOFD.Multiselect = False Then
                    strRet = myOFD.FileName
                Else
                    ' Joins every selected path with a trailing |, e.g. C:\a.txt and C:\b.txt give
                    ' "C:\a.txt|C:\b.txt|".
                    For intI = 0 To myOFD.FileNames.Length - 1
                        strRet = strRet & myOFD.FileNames(intI) & "|"
                    Next intI
                    ' Cuts the last | added by the loop, giving "C:\a.txt|C:\b.txt".
                    strRet = strRet.Substring(0, strRet.Length - 1)
                End If
            Else
                strRet = ""
            End If
            _DialogReturn = strRet
            Return (strRet)
        Catch objEx As Exception
            ' The error is reported here instead of being raised to the COM caller, which only
            ' sees strRetOnError.
            DisplayError(objEx, "", ExHandlingModeEnum.NoErrorHandling, OkProtectionLevelEnum.FilesProtected, "", "Error-Display", True)
            _DialogReturn = strRetOnError
            Return (strRetOnError)
        End Try

    End Function

    <ComVisible(True)>
    Function SaveFileFromDialog(Optional strInitialDir As String = "", Optional strDialogTitle _
                                As String = "Datei speichern unter...", Optional strDftFileName _
                                As String = "", Optional strFilter As String = _
                                "All files (*.*)|*.*", Optional strDftExtension As String = "", _
                                Optional blnAddExtension As Boolean = True, Optional strRetOnError As String = "") As String
        'Opens an SaveFileDialog
        Dim mySFD As New SaveFileDialog()
        Dim strRet As String = ""

        Try
            mySFD.Title = strDialogTitle
            ' When AddExtension is True and the user types a name with no extension, DefaultExt is
            ' appended, e.g. "report" with "xlsx" becomes "report.xlsx".
            mySFD.DefaultExt = strDftExtension
            mySFD.AddExtension = blnAddExtension

            If strInitialDir.Length > 0 Then
                mySFD.InitialDirectory = strInitialDir
            End If
            If strDftFileName.Length > 0 Then
                mySFD.FileName = strDftFileName
            End If
            mySFD.Filter = strFilter

            If mySFD.ShowDialog = DialogResult.OK Then
                strRet = mySFD.FileName
            Else
                strRet = ""
            End If
            ' Cancel also resets DialogReturn to "", so a stale earlier path never remains.
            _DialogReturn = strRet
            Return (strRet)
        Catch objEx As Exception
            DisplayError(objEx, "", ExHandlingModeEnum.NoErrorHandling, OkProtectionLevelEnum.FilesProtected, "", "Error-Display", True)
            _DialogReturn = strRetOnError
            Return (strRetOnError)
        End Try

    End Function

    <ComVisible(True)>
    Function OpenFolderFromDialog(Optional strInitialDir As String = "", Optional strDialogTitle _
                                  As String = "Verzeichnis auswählen...", Optional intRootFolder _
                                  As Environment.SpecialFolder = Environment.SpecialFolder.MyComputer, Optional _
                                  blnShowNewFolderButton As Boolean = True, Optional strRetOnError As String = "") As String
        'Opens a Folder Browser Dialog
        Dim myFBD As New FolderBrowserDialog()
        Dim strRet As String = ""

        Try
            myFBD.ShowNewFolderButton = blnShowNewFolderButton
            myFBD.Description = strDialogTitle
            ' RootFolder limits the tree the user can browse; SelectedPath only preselects a
            ' folder within it.
            myFBD.RootFolder = intRootFolder
            If strInitialDir.Length > 0 Then
                myFBD.SelectedPath = strInitialDir
            End If

            If myFBD.ShowDialog = DialogResult.OK Then
                strRet = myFBD.SelectedPath
            Else
                strRet = ""
            End If
            _DialogReturn = strRet
            Return (strRet)
        Catch objEx As Exception
            ' Same error path as the file dialogs: report, then store and return strRetOnError.
            DisplayError(objEx, "", ExHandlingModeEnum.NoErrorHandling, OkProtectionLevelEnum.FilesProtected, "", "Error-Display", True)
            _DialogReturn = strRetOnError
            Return (strRetOnError)
        End Try

    End Function

End Class
