Option Explicit On
Option Infer Off

Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' ComClass exposes only instance members to COM clients, so each Shared function below is paired
''' with an instance wrapper ending in COM that forwards all of its arguments unchanged and returns
''' the Shared result.
''' </summary>
<ComClass()> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class clsLic

#Region "--- Declarations ---"

    ''' <summary>
    ''' The redirect file lives in the local license folder from GetLicFolderLocalFullPath, and
    ''' GetLicRedirect2Value reads the text of its Redirect node.
    ''' </summary>
    Public Const conLicRedirectFileName As String = "ValdeLin.Redirect.xml"
    ''' <summary>
    ''' The values file name is searched in up to three folders by GetLicFileFullPath: the redirect
    ''' target or the local folder, then the calling assembly's folder, then this assembly's folder.
    ''' </summary>
    Public Const conLicValuesFileName As String = "ValdeLin.Values.xml"
    ''' <summary>
    ''' This format turns the expiry date into text inside the hash input of CreateLicCode, so
    ''' changing it changes every computed code and existing codes would stop matching.
    ''' </summary>
    Public Const conLicExpiryDateTimeFormat As String = "yyyy-MM-dd"
    Public Const conRedirectNodeName As String = "Redirect"
    ''' <summary>
    ''' Sentinel that several functions return instead of throwing; callers compare it
    ''' case-insensitively.
    ''' </summary>
    Public Const conErrReturnKeyString As String = "$ERROR$"

    ''' <summary>
    ''' Filled through ByRef by ValidLicExists and CheckLicValues; negative members mean failure,
    ''' and the caller's initial value stays untouched when CheckLicValues returns False because the
    ''' expiry value is not a date.
    ''' </summary>
    Public Enum LicCheckStateEnum
        undefined = 0
        Valid = 1
        Invalid = -1
        MissingEntry = -2
        Expired = -3
        CheckError = -4
    End Enum

#End Region


    'Lic Validation:
    '---------------


    ReadOnly Property LicFileNameRedirect As String
        Get
            ' Instance property, so COM clients can read the constant that Shared members use.
            Return conLicRedirectFileName
        End Get
    End Property

    ReadOnly Property LicFileNameValues As String
        Get
            Return conLicValuesFileName
        End Get
    End Property

    ''' <summary>
    ''' Resolves the values file, takes the first direct child Lic of the root that matches the
    ''' function (and the name, if one is given), and hands its stored fields to CheckLicValues. The
    ''' result is also reported through the ByRef message, state and name; file or parse failures
    ''' propagate as exceptions.
    ''' </summary>
    Public Shared Function ValidLicExists(strLicFunction As String, Optional strLicOnName As String = "", Optional strLicFileFullPath As String = "$AutoDetect$", Optional ByRef strRetMessage As String = "", Optional intCreateExiryDateMessageDaysBefore As Integer = 21, Optional ByRef intRetLicCheckState As LicCheckStateEnum = LicCheckStateEnum.undefined, Optional ByRef strRetLicOnName As String = "") As Boolean
        'Return True if Lic-Entry for "strLicFunction" is available and is valid.
        'Die Funktion selber ist für Warnung verantwortlich falls Lic in 21 Tagen ablaufen soll (oder "x" Tag hier als Parameter angegeben).
        Dim bRtn As Boolean = False

        Try
            ' A Nothing or empty path, or the "$AutoDetect$" marker in any casing, switches to the
            ' automatic search.
            If String.IsNullOrEmpty(strLicFileFullPath) OrElse strLicFileFullPath.Equals("$AutoDetect$", StringComparison.OrdinalIgnoreCase) Then
                strLicFileFullPath = clsLic.GetLicFileFullPath
                ' A path equal to the sentinel is treated as a failed lookup.
                If strLicFileFullPath.Equals(clsLic.conErrReturnKeyString, StringComparison.OrdinalIgnoreCase) Then Throw New Exception("Error retrieving Lic-File path!")
            End If
            ' Only the resolved path is tested, and the exception text names it so the caller can
            ' see which location was tried.
            If Not File.Exists(strLicFileFullPath) Then Throw New Exception("Lic-File " & strLicFileFullPath & vbNewLine & " is not available!")

            Dim xmlLicFile As XmlDocument
            xmlLicFile = New XmlDocument()
            xmlLicFile.Load(strLicFileFullPath)
            ' The values are pasted into the XPath text, e.g. function F and name N give
            ' Lic[LicFunction='F' and LicOnName='N']; a value holding an apostrophe yields an
            ' invalid expression and SelectSingleNode throws.
            Dim sXPath As String = "Lic[LicFunction='" & strLicFunction & "'"
            If Not String.IsNullOrEmpty(strLicOnName) Then sXPath &= " and " & "LicOnName='" & strLicOnName & "'"
            sXPath &= "]"
            ' Relative to the root element, so only direct children named Lic are searched; with
            ' duplicate entries the first in document order wins.
            Dim xmlNodeLic As XmlNode = xmlLicFile.DocumentElement.SelectSingleNode(sXPath)
            ' Each of LicCode, LicOnName, LicFunction, LicExpiryDate and LicExpiryMaxStarts must
            ' exist under the entry (a missing one throws on InnerText), and LicExpiryMaxStarts
            ' must parse as an Integer.
            If Not xmlNodeLic Is Nothing Then
                'Lic-Entry for "strLicFunction" is available:
                bRtn = CheckLicValues(xmlNodeLic.SelectSingleNode("LicCode").InnerText, xmlNodeLic.SelectSingleNode("LicOnName").InnerText, xmlNodeLic.SelectSingleNode("LicFunction").InnerText, xmlNodeLic.SelectSingleNode("LicExpiryDate").InnerText, Integer.Parse(xmlNodeLic.SelectSingleNode("LicExpiryMaxStarts").InnerText), strRetMessage, intCreateExiryDateMessageDaysBefore, intRetLicCheckState)
                ' The stored name is returned even when the check failed, so callers can show
                ' whose license was rejected.
                strRetLicOnName = xmlNodeLic.SelectSingleNode("LicOnName").InnerText

            Else
                ' Missing entry is reported without an exception; strRetLicOnName keeps the
                ' caller's value.
                strRetMessage = "Lizenz für: " & strLicFunction & " nicht eingetragen!"
                intRetLicCheckState = LicCheckStateEnum.MissingEntry
                bRtn = False
            End If

            Return bRtn


        Catch ex As Exception
            ' Throw ex restarts the stack trace here, so callers see this line as the origin.
            Throw ex
        End Try

    End Function

    Public Function ValidLicExistsCOM(strLicFunction As String, Optional strLicOnName As String = "", Optional strLicFileFullPath As String = "$AutoDetect$", Optional ByRef strRetMessage As String = "", Optional intCreateExiryDateMessageDaysBefore As Integer = 21, Optional ByRef intRetLicCheckState As LicCheckStateEnum = LicCheckStateEnum.undefined, Optional ByRef strRetLicOnName As String = "") As Boolean
        Return clsLic.ValidLicExists(strLicFunction, strLicOnName, strLicFileFullPath, strRetMessage, intCreateExiryDateMessageDaysBefore, intRetLicCheckState, strRetLicOnName)
    End Function

    ''' <summary>
    ''' Builds a multi-line summary: five LicInfo fields, then one tab-separated line per Lic entry
    ''' between two "$Lic-Functions$" marker lines. Any failure, including a missing node or an
    ''' unparseable date, returns the sentinel instead of throwing.
    ''' </summary>
    Function GetLicInformationText(Optional strLicFileFullPath As String = "$AutoDetect$") As String
        Dim strRtn As String = ""
        Try
            If String.IsNullOrEmpty(strLicFileFullPath) OrElse strLicFileFullPath.Equals("$AutoDetect$", StringComparison.OrdinalIgnoreCase) Then
                strLicFileFullPath = clsLic.GetLicFileFullPath
                If strLicFileFullPath.Equals(clsLic.conErrReturnKeyString, StringComparison.OrdinalIgnoreCase) Then Throw New Exception("Error retrieving Lic-File path!")
            End If
            If Not File.Exists(strLicFileFullPath) Then Throw New Exception("Lic-File " & strLicFileFullPath & vbNewLine & " is not available!")

            strRtn = ""
            Dim xmlLicFile As XmlDocument
            xmlLicFile = New XmlDocument()
            xmlLicFile.Load(strLicFileFullPath)
            ' Without a LicInfo child this is Nothing, the next line throws, and the Catch turns
            ' that into the sentinel.
            Dim xmlNodeLicInfo As XmlNode = xmlLicFile.DocumentElement.SelectSingleNode("LicInfo")
            strRtn &= "LicOnCustID:" & xmlNodeLicInfo.SelectSingleNode("LicOnCustID").InnerText & vbNewLine
            strRtn &= "LicOnName:" & xmlNodeLicInfo.SelectSingleNode("LicOnName").InnerText & vbNewLine
            strRtn &= "LicFormatVersion:" & xmlNodeLicInfo.SelectSingleNode("LicFormatVersion").InnerText & vbNewLine
            strRtn &= "CreationDate:" & xmlNodeLicInfo.SelectSingleNode("CreationDate").InnerText & vbNewLine
            strRtn &= "LicID:" & xmlNodeLicInfo.SelectSingleNode("LicID").InnerText & vbNewLine

            strRtn &= "$Lic-Functions$" & vbNewLine
            For Each xmlNodeLicFunction As XmlNode In xmlLicFile.DocumentElement.SelectNodes("Lic")
                ' "(-)" marks an expiry date earlier than today and "(+)" anything else, so an
                ' entry dated today shows "(+)"; the date text is parsed with the current culture.
                strRtn &= xmlNodeLicFunction.SelectSingleNode("LicFunction").InnerText & vbTab & xmlNodeLicFunction.SelectSingleNode("LicExpiryDate").InnerText & vbTab & If(Convert.ToDateTime(xmlNodeLicFunction.SelectSingleNode("LicExpiryDate").InnerText) < Today, "(-)", "(+)") & vbNewLine
            Next
            strRtn &= "$Lic-Functions$" & vbNewLine

            ' Trim drops the newline after the closing marker.
            Return strRtn.Trim


        Catch ex As Exception
            Return conErrReturnKeyString
        End Try

    End Function

    ''' <summary>
    ''' Returns the first existing candidate in the search order; when none exists it still returns
    ''' the path next to this assembly, so callers must check File.Exists themselves. It also
    ''' creates the local folder as a side effect.
    ''' </summary>
    Shared Function GetLicFileFullPath() As String
        'Return actual "....ValdeLin.Values.xml" (local, redirected or next to the assemblies).
        Dim strLicFileFullPath As String = ""
        Dim strLocalLicFilePath As String
        Dim strFullPath2LicFile As String
        Dim strLibraryPath As String
        Dim strApplicationPath As String

        Try
            'LicValuesFolderLoc 1 : <CommonDocuments>\IXLARO\Lic
            strLocalLicFilePath = GetLicFolderLocalFullPath()
            ' Creating the folder lets a redirect file be placed there later; a creation failure
            ' propagates through the rethrow.
            If Not Directory.Exists(strLocalLicFilePath) Then
                'create missing "<CommonDocuments>\IXLARO\Lic"
                Directory.CreateDirectory(strLocalLicFilePath)
            End If

            'LicValuesFolderLoc 2 : <CommonDocuments>\IXLARO\Lic\ValdeLin.Redirect.xml :
            strFullPath2LicFile = clsLic.GetLicRedirect2Value
            ' Any other text is taken as a full path, including the sentinel returned when the
            ' Redirect node is missing; such a path fails File.Exists and the search falls through
            ' to the assembly folders.
            If strFullPath2LicFile <> "" AndAlso strFullPath2LicFile <> "." AndAlso strFullPath2LicFile <> "RedirectNotExisting" Then
                'Redirect value is the full path of the values file.
            Else
                'Value: "", "." or "RedirectNotExisting"
                strFullPath2LicFile = Path.Combine(strLocalLicFilePath, clsLic.conLicValuesFileName)
            End If

            ' Reached both when the redirect target and when the local default file are missing.
            If Not File.Exists(strFullPath2LicFile) Then

                'LicValuesFolderLoc 3 : "Same folder as calling assembly:"
                strLibraryPath = Assembly.GetCallingAssembly.Location
                ' GetCallingAssembly is the assembly of the method that called this one; when that
                ' is another method of this class, such as ValidLicExists or a COM wrapper, it is
                ' this library itself and this step equals the next.
                strFullPath2LicFile = Path.Combine(Path.GetDirectoryName(strLibraryPath), clsLic.conLicValuesFileName)
                If Not File.Exists(strFullPath2LicFile) Then

                    'LicValuesFolderLoc 4 : "Same Folder as ValdeLin.dll:"
                    strApplicationPath = Assembly.GetExecutingAssembly.Location
                    ' No existence check here: this path is returned even if the file is absent.
                    strFullPath2LicFile = Path.Combine(Path.GetDirectoryName(strApplicationPath), clsLic.conLicValuesFileName)

                End If
            End If
            'Return Value:
            strLicFileFullPath = strFullPath2LicFile

            Return strLicFileFullPath

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function GetLicFileFullPathCOM() As String
        Return clsLic.GetLicFileFullPath
    End Function

    ''' <summary>
    ''' Only combines paths; the file need not exist.
    ''' </summary>
    Shared Function GetLicRedirectFileFullPath() As String
        'Return "<CommonDocuments>\IXLARO\Lic\ValdeLin.Redirect.xml"
        Dim strLicLocatorsFileFolder As String
        strLicLocatorsFileFolder = clsLic.GetLicFolderLocalFullPath
        Dim strLicLocatorsFileFullPath As String = Path.Combine(strLicLocatorsFileFolder, clsLic.conLicRedirectFileName)
        Return strLicLocatorsFileFullPath
    End Function

    Function GetLicRedirectFileFullPathCOM() As String
        Return clsLic.GetLicRedirectFileFullPath
    End Function

    ''' <summary>
    ''' Three kinds of result: the trimmed Redirect text (which may be "" or "."), the sentinel when
    ''' the root has no Redirect child, or "RedirectNotExisting" when the file is absent. Malformed
    ''' XML throws.
    ''' </summary>
    Shared Function GetLicRedirect2Value() As String
        Try
            Dim strLicRedirectFileFullPath As String = clsLic.GetLicRedirectFileFullPath
            Dim strRtn As String = ""
            If File.Exists(strLicRedirectFileFullPath) Then
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(strLicRedirectFileFullPath)
                Dim xmlNodeStore As XmlNode = xmlDoc.DocumentElement.SelectSingleNode(conRedirectNodeName)
                If Not xmlNodeStore Is Nothing Then
                    ' Trimming ignores whitespace and line breaks around the path in the file.
                    strRtn = xmlNodeStore.InnerText.Trim
                Else
                    strRtn = conErrReturnKeyString
                End If
                xmlDoc = Nothing
            Else
                strRtn = "RedirectNotExisting"
            End If
            Return strRtn


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function GetLicRedirect2ValueCOM() As String
        Return clsLic.GetLicRedirect2Value
    End Function

    ''' <summary>
    ''' Common Documents folder plus a fixed subfolder; existence is not checked here,
    ''' GetLicFileFullPath creates it.
    ''' </summary>
    Shared Function GetLicFolderLocalFullPath() As String
        'Return local cLocalLicCacheFolderFullPath:
        Dim strRtn As String
        strRtn = clsLic.GetCommonDocumentsDir
        strRtn = Path.Combine(strRtn, "IXLARO\Lic")
        Return strRtn
    End Function

    Function GetLicFolderLocalFullPathCOM() As String
        Return clsLic.GetLicFolderLocalFullPath
    End Function

    ''' <summary>
    ''' Needs an existing redirect file whose root has a Redirect child: a missing file makes Load
    ''' throw and a missing node throws on InnerText, both rethrown. Returns True on success and
    ''' never False. Writing "." or "" makes GetLicFileFullPath use the local default again.
    ''' </summary>
    Shared Function SetRedirectValuesFilePath(strValuesFileFullPath As String) As Boolean
        'Set the Path within File "ValdeLin.Redirect.xml" (Value "." or full path of the values file).
        Dim xmlLicRedirectDoc As New XmlDocument
        Try
            Dim strLicRedirectFileFullPath As String = clsLic.GetLicRedirectFileFullPath
            xmlLicRedirectDoc.Load(strLicRedirectFileFullPath)
            Dim xmlNodeRedirect As XmlNode = xmlLicRedirectDoc.DocumentElement.SelectSingleNode(conRedirectNodeName)
            ' Setting InnerText replaces any child content of the node with plain text.
            xmlNodeRedirect.InnerText = strValuesFileFullPath
            xmlLicRedirectDoc.Save(strLicRedirectFileFullPath)
            Return True


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function SetRedirectValuesFilePathCOM(strValuesFileFullPath As String) As Boolean
        Return clsLic.SetRedirectValuesFilePath(strValuesFileFullPath)
    End Function


    'Lic. Checking:
    '--------------
    'LicCode = Hash(LicOnName, LicFunction, LicExpiryDate, LicExpiryMaxStarts)


    Shared Function CreateLicCode(strLicOnName As String, strLicFunction As String, objLicExpiryDate As Object, strLicExpiryMaxStarts As String, strFunctionCallPwd As String) As String
        'Create LicCodes (only if strFunctionCallPwd='FunctionCallPwd').
        Dim strLicCode As String = ""

        ' Builds one input string from name, function, normalized expiry date and max starts and
        ' hashes it; without the matching password the sentinel is returned. An empty name throws
        ' in Substring, a Nothing name or password throws too, and these exceptions are rethrown.
        Try
            'Call only allowed with supervisor-FunctionPwd:
            If Not strFunctionCallPwd.Equals(My.Resources.FunctionCallPwd, StringComparison.InvariantCulture) Then Return conErrReturnKeyString

            'Create strLicOnName for LicCreation:
            strLicCode = strLicOnName.Substring(0, 1) + "~" + strLicOnName + "@" + strLicOnName + "~" + strLicOnName.Substring(strLicOnName.Length - 1, 1)

            ' Example: name "AB", function "F", max starts "5" give "A~AB@AB~B~F~<date>~5", where
            ' the name part is first character, "~", name, "@", name, "~", last character.
            strLicCode &= "~" & strLicFunction
            ' The date is normalized so a DateTime and an equivalent date string hash alike;
            ' values that are not dates hash as the fixed fallback date.
            strLicCode &= "~" & FormatLicExpiryDate(objLicExpiryDate)

            ' CheckLicValues passes an Integer here, which is converted to text, so a file value
            ' of "05" is checked as "5"; codes must be created with that canonical text.
            strLicCode &= "~" & strLicExpiryMaxStarts

            'Return: hash formatted in blocks of 4 like "98d5-8ea1-..."
            Return clsLic.GetStringMD5Hash(strLicCode, "lower", 4, "-")


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function CreateLicCodeCOM(strLicOnName As String, strLicFunction As String, objLicExpiryDate As Object, strLicExpiryMaxStarts As String, strFunctionCallPwd As String) As String
        Return clsLic.CreateLicCode(strLicOnName, strLicFunction, objLicExpiryDate, strLicExpiryMaxStarts, strFunctionCallPwd)
    End Function

    ''' <summary>
    ''' Checks run in order: code present and not the sentinel, name not empty, recomputed code
    ''' equal to the stored one ignoring case, then the expiry date. A result inside the warning
    ''' window still returns True, with a message. An expiry value that is not a date returns False
    ''' with an empty message.
    ''' </summary>
    Shared Function CheckLicValues(strLicCode As String, strLicOnName As String, strLicFunction As String, objLicExpiryDate As Object, intLicExpiryMaxStarts As Integer, Optional ByRef strRetMessage As String = "", Optional intCreateExpiryDateMessageDaysBefore As Integer = 21, Optional ByRef intRetLicCheckState As LicCheckStateEnum = LicCheckStateEnum.undefined) As Boolean
        'Plausi-Checks of lic - Values.
        'If intCreateExpiryDateMessageDaysBefore=21 then 21 days before LicExpiryDate a Warning will be returned.
        Dim datExpiryDateActual As DateTime
        Dim objTimeSpan As TimeSpan
        Dim intTimeSpanDays As Integer

        Try
            ' Cleared first, so a True result without a warning leaves an empty message.
            strRetMessage = ""

            'Plausi-Check for empty LicCode ("ERROR" included in here):
            If String.IsNullOrEmpty(strLicCode) OrElse strLicCode.Equals(conErrReturnKeyString, StringComparison.OrdinalIgnoreCase) Then
                'No LicCode (hmm ......).
                strRetMessage = "Es ist kein Lizenz-Code eingetragen." & vbNewLine & "(" & strLicFunction & ")"
                intRetLicCheckState = LicCheckStateEnum.Invalid
                Return False
            End If
            ' A Nothing name throws here; the Catch sets CheckError and rethrows.
            If strLicOnName.Length = 0 Then
                strRetMessage = "Es ist kein Lizenzname eintragen." & vbNewLine & "(" & strLicFunction & ")"
                intRetLicCheckState = LicCheckStateEnum.Invalid
                Return False
            End If

            'Test:
            If CreateLicCode(strLicOnName, strLicFunction, objLicExpiryDate, intLicExpiryMaxStarts, My.Resources.FunctionCallPwd).ToLower <> strLicCode.ToLower Then
                ' Both codes are lower-cased, so a code stored in upper case also matches.
                strRetMessage = "Lizenz-Daten und Lizenz-Code passen nicht zusammen." & vbNewLine & "(" & strLicFunction & ")"
                intRetLicCheckState = LicCheckStateEnum.Invalid
                Return False
            End If

            'Test ExpiryDate:
            If IsDate(objLicExpiryDate) Then
                datExpiryDateActual = Convert.ToDateTime(objLicExpiryDate)
                objTimeSpan = datExpiryDateActual - Date.Now
                ' Days truncates toward zero and includes the time of day, e.g. expiry at midnight
                ' of day E and now at 23:00 on E gives -23 hours, hence 0 days.
                intTimeSpanDays = objTimeSpan.Days

                ' Following the truncation, expiry is reported only when at least a full day has
                ' passed since the expiry date's midnight, so the license stays valid through the
                ' whole expiry day.
                If intTimeSpanDays < 0 Then
                    'LicExpiryDate expired:
                    strRetMessage = "Lizenz ist abgelaufen (" & objLicExpiryDate & ")." & vbNewLine & "(" & strLicFunction & ")"
                    intRetLicCheckState = LicCheckStateEnum.Expired
                    Return False

                ElseIf intTimeSpanDays <= intCreateExpiryDateMessageDaysBefore Then
                    'LicExpiryDate in near future:
                    strRetMessage = "Lizenz wird in " & intTimeSpanDays & " Tagen ablaufen (" & objLicExpiryDate & ")." & vbNewLine & "(" & strLicFunction & ")"
                    ' With the default 21, a remaining 21 days gives the warning and 22 days none;
                    ' the state is still Valid.
                    intRetLicCheckState = LicCheckStateEnum.Valid
                    Return True

                Else
                    'Valid, no Warning displayed:
                    intRetLicCheckState = LicCheckStateEnum.Valid
                    Return True

                End If

            Else
                'Something went wrong (recheck Lic-Values):
                Return False

            End If

        Catch ex As Exception
            ' CheckError is set before rethrowing, so a variable passed ByRef holds it even though
            ' the call throws.
            intRetLicCheckState = LicCheckStateEnum.CheckError
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Parameters are forwarded by position, so the differently named days parameter maps to
    ''' intCreateExpiryDateMessageDaysBefore.
    ''' </summary>
    Public Function CheckLicValuesCOM(strLicCode As String, strLicOnName As String, strLicFunction As String, objLicExpiryDate As Object, intLicExpiryMaxStarts As Integer, Optional ByRef strRetMessage As String = "", Optional intShowExiryDateMessageDaysBefore As Integer = 21, Optional ByRef intRetLicCheckState As LicCheckStateEnum = LicCheckStateEnum.undefined) As Boolean
        Return clsLic.CheckLicValues(strLicCode, strLicOnName, strLicFunction, objLicExpiryDate, intLicExpiryMaxStarts, strRetMessage, intShowExiryDateMessageDaysBefore, intRetLicCheckState)
    End Function


    'Others:
    '-------
    Function GetLicInfo(Optional strItemName As String = "LicOnName", Optional strLicFileFullPath As String = "$AutoDetect$") As String
        'Return one info-value of File "....ValdeLin.Values.xml".

        'LicInfo/LicOnCustID
        'LicInfo/LicOnName
        'LicInfo/LicFormatVersion

        'LicInfo/CreationDate
        'LicInfo/LicID
        Dim strRtn As String = ""
        ' Returns the text of LicInfo/<strItemName>; the name becomes part of an XPath, so nested
        ' paths below LicInfo also work. Every failure returns the sentinel.
        Try
            If String.IsNullOrEmpty(strLicFileFullPath) OrElse strLicFileFullPath.Equals("$AutoDetect$", StringComparison.OrdinalIgnoreCase) Then
                strLicFileFullPath = clsLic.GetLicFileFullPath
                If strLicFileFullPath.Equals(clsLic.conErrReturnKeyString, StringComparison.OrdinalIgnoreCase) Then Throw New Exception("Error retrieving Lic-File path!")
            End If
            If Not File.Exists(strLicFileFullPath) Then Throw New Exception("Lic-File " & strLicFileFullPath & vbNewLine & " is not available!")

            Dim xmlLicFile As XmlDocument
            xmlLicFile = New XmlDocument()
            xmlLicFile.Load(strLicFileFullPath)

            Dim sXPath As String = "LicInfo/" & strItemName
            Dim xmlNodeResult As XmlNode = xmlLicFile.DocumentElement.SelectSingleNode(sXPath)
            If Not xmlNodeResult Is Nothing Then
                Return xmlNodeResult.InnerText
            Else
                ' Thrown only to reach the Catch below, which turns it into the sentinel.
                Throw New Exception("Lic-Info-Node: " & strItemName & vbNewLine & " is not available!")
            End If


        Catch ex As Exception
            Return conErrReturnKeyString
        End Try

    End Function

    ''' <summary>
    ''' Demo means the license name could not be read, is empty or contains "DEMO"; any exception
    ''' also gives True.
    ''' </summary>
    Function IsDemo(Optional strLicFileFullPath As String = "$AutoDetect$") As Boolean
        Try
            Dim strlicOnName As String = ""
            strlicOnName = GetLicInfo("LicOnName", strLicFileFullPath)
            ' Contains is case-sensitive, so a name containing "Demo" in mixed case does not count
            ' as demo; the sentinel check catches GetLicInfo failures.
            If Not (Not strlicOnName.Contains("DEMO") AndAlso Not String.IsNullOrEmpty(strlicOnName)) OrElse strlicOnName.Contains(clsLic.conErrReturnKeyString) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' A DateTime is kept, a string is kept only if it parses as a date, and anything else becomes
    ''' the fixed fallback date. Nothing makes GetType throw, since this function has no handler.
    ''' </summary>
    Shared Function FormatLicExpiryDate(objLicExpiryDate As Object) As String
        Dim objValueType As System.Type
        Dim strRtn As String = ""

        objValueType = objLicExpiryDate.GetType
        Select Case objValueType
            ' Empty branch: a DateTime passes unchanged, and the format below drops its time part.
            Case GetType(DateTime) 'Format: System.DateTime
            Case GetType(String) 'Format: System.String
                If Not IsDate(objLicExpiryDate) Then
                    objLicExpiryDate = New Date(1900, 1, 1)
                End If
            Case Else   'Format: others/unknown
                objLicExpiryDate = New Date(1900, 1, 1)
        End Select
        ' Strings are parsed with the current culture, so the same date text can yield a different
        ' date, and thus a different license code, on machines set to another culture.
        strRtn = Convert.ToDateTime(objLicExpiryDate).ToString(clsLic.conLicExpiryDateTimeFormat)

        Return strRtn

    End Function

    Function FormatLicExpiryDateCOM(objLicExpiryDate As Object) As String
        Return clsLic.FormatLicExpiryDate(objLicExpiryDate)
    End Function


    'HASH/MD5 Helper-Functions:
    '--------------------------
    Friend Shared Function GetStringMD5Hash(ByRef strStringToHash As String, Optional strReturnUpperOrLowerCase As String = "lower", Optional intFormatBlockSize As Integer = 0, Optional strFormatChr As String = "-") As String
        'Returns hash in 32 chr format like "98d58ea1739c020187ff294fb83277c2" (when intFormatBlockSize=0).
        'If intFormatBlockSize=4 then add "strFormatChr"...
        '98d5-8ea1-739c-0201-87ff-294f-b832-77c2
        Dim md5Obj As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim bytesToHash() As Byte
        Dim sbHash As New StringBuilder
        Dim strHash32 As String = ""
        Dim strHash32formated As String = ""
        Dim intLpX As Integer
        Dim intLpC As Integer

        ' MD5 of the input as 32 hex characters, cased as requested and optionally split into
        ' equal blocks.
        Try
            ' ASCII encoding turns each non-ASCII character into '?', so names differing only in
            ' such characters produce the same hash.
            bytesToHash = System.Text.ASCIIEncoding.ASCII.GetBytes(strStringToHash)
            Dim bytesHashed() As Byte = md5Obj.ComputeHash(bytesToHash)

            '2. Convert Bytes to 2 Hex-chars' and build new String-object:
            For intLpX = 0 To bytesHashed.Length - 1
                ' Each of the 16 hash bytes becomes two lower-case hex digits, giving 32
                ' characters.
                sbHash.Append(bytesHashed(intLpX).ToString("x2"))
            Next

            '3. Convert Hash-string to "UpperCase" or "LowerCase":
            Select Case strReturnUpperOrLowerCase.ToLower
                Case "lower", "lowercase"
                    strHash32 = sbHash.ToString.ToLower
                Case "upper", "uppercase"
                    strHash32 = sbHash.ToString.ToUpper
                ' Unknown casing words fall back to lower case.
                Case Else
                    strHash32 = sbHash.ToString.ToLower
            End Select

            '4. Format in blocks like "98d5-8ea1-739c-...":
            If intFormatBlockSize > 0 Then
                Select Case intFormatBlockSize
                    ' Only sizes that divide 32 evenly are accepted; other sizes, e.g. 3, return
                    ' the hash unformatted.
                    Case 1, 2, 4, 8, 16
                        ' Example: size 4 gives 8 blocks, each followed by the separator, 40
                        ' characters in all.
                        intLpC = CInt(32 / intFormatBlockSize)
                        For intLpX = 1 To intLpC
                            strHash32formated &= strHash32.Substring((intLpX - 1) * intFormatBlockSize, intFormatBlockSize) & strFormatChr
                        Next
                        ' Removes the trailing separator, so size 4 with "-" yields 39 characters.
                        strHash32formated = strHash32formated.Substring(0, strHash32formated.Length - strFormatChr.Length)
                    Case Else
                        strHash32formated = strHash32
                End Select
            Else
                strHash32formated = strHash32
            End If
            Return strHash32formated

        Catch ex As Exception
            Throw ex
        End Try

    End Function


    'CommonDocumentsDir:
    '-------------------

    Public Shared Function GetCommonDocumentsDir() As String
        Dim strRtn As String = ""

        ' The Common Documents folder is shared by all users of the machine.
        strRtn = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        ' Expands any environment-variable references remaining in the returned path.
        strRtn = System.Environment.ExpandEnvironmentVariables(strRtn)
        Return strRtn

    End Function

    ''' <summary>
    ''' Returned as Object, which COM clients receive as a variant holding the string.
    ''' </summary>
    Function GetCommonDocumentsDirCOM() As Object
        Return clsLic.GetCommonDocumentsDir
    End Function


End Class
