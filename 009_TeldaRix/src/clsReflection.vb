Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Klasse für  Reflection (COM-Library und Klassenmodul in das Projekt integrieren)
''' </summary>
<ComClass()>
<ComVisible(True)>
Public Class clsReflection

    ''' <summary>
    ''' The values match Microsoft.VisualBasic.CallType, so a value of this enum passes as a
    ''' CallType by its number alone. Changing a number breaks SetPropertyByNameCOM.
    ''' </summary>
    <ComVisible(True)>
    Public Enum CallTypeEnum
        Method = 1 'CallType.Method
        PrpGet = 2 'CallType.Get
        PrpLet = 4 'CallType.Let
        PrpSet = 8 'CallType.Set
    End Enum

    ''' <summary>
    ''' Reflection get Property By Name
    ''' </summary>
    ''' <param name="objRef">Referenz auf das Objekt</param>
    ''' <param name="strPrpName">Property-Name</param>
    ''' <returns>Prp-Wert</returns>
    <ComVisible(False)>
    Public Shared Function GetPropertyByName(objRef As Object, strPrpName As String) As Object
        ' Late-bound read. A missing property or a wrong call type throws to the caller, because
        ' nothing is caught here.
        GetPropertyByName = CallByName(objRef, strPrpName, CallType.Get)
    End Function

    ''' <summary>
    ''' Reflection get Property By Name (Public Interface Function: COM)
    ''' </summary>
    ''' <param name="objRef">Referenz auf das Objekt</param>
    ''' <param name="strPrpName">Property-Name</param>
    ''' <returns>Prp-Wert</returns>
    Public Function GetPropertyByNameCOM(objRef As Object, strPrpName As String) As Object
        GetPropertyByNameCOM = GetPropertyByName(objRef, strPrpName)
    End Function

    ''' <summary>
    ''' Reflection set Property By Name
    ''' </summary>
    ''' <param name="objRef">Referenz auf das Objekt</param>
    ''' <param name="strPrpName">Property-Name</param>
    ''' <param name="intCallType">Aufruftyp</param>
    ''' <param name="objValue">Wert für den Set-Aufruf</param>
    ''' <returns>true oder false</returns>
    <ComVisible(False)>
    Public Shared Function SetPropertyByName(ByVal objRef As Object, ByVal strPrpName As String, ByVal intCallType As CallType, objValue As Object) As Boolean
        ' The value goes in as a one-element argument array. True is returned whenever CallByName
        ' does not throw, and a failure comes back as an exception, never as False.
        CallByName(objRef, strPrpName, intCallType, New Object() {objValue})
        SetPropertyByName = True
    End Function

    ''' <summary>
    ''' Reflection set Property By Name (Public Interface Function: COM)
    ''' </summary>
    ''' <param name="objRef">Referenz auf das Objekt</param>
    ''' <param name="strPrpName">Property-Name</param>
    ''' <param name="intCallType">Aufruftyp</param>
    ''' <param name="objValue">Wert für den Set-Aufruf</param>
    ''' <returns>true oder false</returns>
    <ComVisible(True)>
    Public Function SetPropertyByNameCOM(ByVal objRef As Object, ByVal strPrpName As String, ByVal intCallType As CallTypeEnum, objValue As Object) As Boolean
        ' The COM enum goes to the CallType parameter by numeric value, which is why the two enums
        ' must keep the same numbers.
        SetPropertyByNameCOM = SetPropertyByName(objRef, strPrpName, intCallType, objValue)
    End Function

    ''' <summary>
    ''' Run Method By Name On Object Ref (Public Interface Function: COM)
    ''' </summary>
    ''' <param name="objRef">Referenz auf das Objekt</param>
    ''' <param name="strMethodName">Methodensname</param>
    ''' <param name="objArgs">Argumentenenarray ByRef</param>
    ''' <returns>Zurückgegebener Wert</returns>
    <ComVisible(True)>
    Public Function CallMethodByNameOnObjectCOM(ByVal objRef As Object, ByVal strMethodName As String, ByRef objArgs As Object()) As Object
        ' Exceptions from the called method reach the COM caller, because nothing is caught here.
        CallMethodByNameOnObjectCOM = CallByName(objRef, strMethodName, CallType.Method, objArgs)
    End Function

    ''' <summary>
    ''' Run Method By containing Cmd-String ausführen
    ''' Cmd-String-Format: Full Qualified DLL-Filename (Absolute-Path nötig) ; TypeName (Namespace.Type) ; Methodname ; Method Params as String separated by colon (,)
    ''' </summary>
    ''' <param name="strCmd">zu parsender Cmd-String</param>
    ''' <param name="strSepChar">Separationszeichen</param>
    ''' <returns>Methoden-Rückgabewert</returns>
    <ComVisible(False)>
    Public Shared Function CallMethodByNameFromCmdStr(strCmd As String, Optional strSepChar As String = ";") As Object
        Dim strAssemblyNameOrPath As String
        Dim strTypeName As String
        Dim strMethodName As String
        Dim strMethodParamSignTypNameList As String
        Dim astrParamArr() As String = {}
        ' Field layout after splitting: 0 assembly, 1 type, 2 method, 3 parameter-type list, 4 and
        ' later argument strings. With fewer than four fields an index fails, the catch reports
        ' it, and Nothing is returned.
        CallMethodByNameFromCmdStr = Nothing

        Try
            Dim strArgsArr = clsString.SplitCSVLineToValues(strCmd, strSepChar, True, False, "utf-8", Nothing)
            strAssemblyNameOrPath = strArgsArr(0)
            strTypeName = strArgsArr(1)
            strMethodName = strArgsArr(2)
            strMethodParamSignTypNameList = strArgsArr(3)
            If strArgsArr.GetUpperBound(0) >= 4 Then
                ' Example: "C:\L\Lib.dll;Ns.T;Run;System.Int32,System.String;5;abc" has upper
                ' bound 5, so intParamsCount = 2 and astrParamArr = {"5", "abc"}.
                Dim intParamsCount = strArgsArr.GetUpperBound(0) - 3
                ReDim astrParamArr(intParamsCount - 1)
                Dim intN = 4 + (intParamsCount - 1)
                For i2 As Integer = 4 To intN
                    astrParamArr(i2 - 4) = strArgsArr(i2)
                Next
            Else
                ' An empty array lets CallMethodByName run with no arguments.
                ReDim astrParamArr(-1)
            End If
            CallMethodByNameFromCmdStr = CallMethodByName(strAssemblyNameOrPath, strTypeName, strMethodName, strMethodParamSignTypNameList, astrParamArr)

        Catch ex As Exception
            ' Errors are shown to the user and turned into Nothing, the same result a method that
            ' returns Nothing gives.
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            CallMethodByNameFromCmdStr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Run Method By containing Cmd-String ausführen  (Public Interface Function: COM)
    ''' Cmd-String-Format: Full Qualified DLL-Filename (Absolute-Path nötig) ; TypeName (Namespace.Type) ; Methodname ; Method Params as String separated by colon (,)
    ''' </summary>
    ''' <param name="strCmd">zu parsender Cmd-String</param>
    ''' <param name="strSepChar">Separationszeichen</param>
    ''' <returns>Methoden-Rückgabewert</returns>
    <ComVisible(True)>
    Public Function CallMethodByNameFromCmdStrCOM(strCmd As String, Optional strSepChar As String = ";") As Object
        CallMethodByNameFromCmdStrCOM = CallMethodByNameFromCmdStr(strCmd, strSepChar)
    End Function

    ''' <summary>
    ''' Run Method on Object created on Class From Assembly Name Or Path
    ''' </summary>
    ''' <param name="strAssemblyNameOrPath">Assemblyname Or Path (Keywords allowed: "$EXECUTING$", $CALLING$, $PARENT$, $ENTRY$ ... CALLING and PARENT are the same (only referencing in this case)</param>
    ''' <param name="strTypeName">Type FullQualified Name (NamespaceName.TypeName)</param>
    ''' <param name="strMethodName">Methodname</param>
    ''' <param name="strMethodParamSignTypNameList">Method-Param-List (: separated, without blanks)</param>
    ''' <param name="strArgsArr">Argument-Array of String (auto-converted by parameter-list!)</param>
    ''' <returns>Function-Result (Object)</returns>
    ''' <remarks>Usage with AddressOf</remarks>
    <ComVisible(False)>
    Public Shared Function CallMethodByName(strAssemblyNameOrPath As String, strTypeName As String, strMethodName As String, strMethodParamSignTypNameList As String, ParamArray strArgsArr As String()) As Object
        Dim objAssembly As Assembly = Nothing
        Dim objMethodInfo As MethodInfo = Nothing
        Dim objClass As Object
        Dim arrArgs() As Object
        CallMethodByName = Nothing
        Try
            ' Environment variables such as %ProgramFiles% are expanded before the path-or-name
            ' check, so they may appear in paths.
            strAssemblyNameOrPath = System.Environment.ExpandEnvironmentVariables(strAssemblyNameOrPath)
            ' Any backslash marks a file path. Assembly.LoadFile needs an absolute path.
            If strAssemblyNameOrPath.Contains("\") = True Then
                objAssembly = System.Reflection.Assembly.LoadFile(strAssemblyNameOrPath)
            Else
                ' Keywords are matched without regard to case.
                Select Case strAssemblyNameOrPath.ToUpper
                    Case "$EXECUTING$" : objAssembly = System.Reflection.Assembly.GetExecutingAssembly()
                    ' This gives the assembly that called this method. Through the wrappers in
                    ' this class, that is this library itself.
                    Case "$CALLING$", "$PARENT$" : objAssembly = System.Reflection.Assembly.GetCallingAssembly()
                    ' GetEntryAssembly can be Nothing when the process was started from unmanaged
                    ' code, such as a COM client. The check below then returns Nothing.
                    Case "$ENTRY$", "$ENTRY" : objAssembly = System.Reflection.Assembly.GetEntryAssembly()
                    Case Else
                        Try
                            ' Nothing makes CreateInstance look up the type in the executing
                            ' assembly.
                            If strAssemblyNameOrPath.Length = 0 Then strAssemblyNameOrPath = Nothing 'It's the call site
                            ' The assembly is found by creating a throwaway instance of the type,
                            ' which needs a public parameterless constructor. Any failure quietly
                            ' becomes Nothing.
                            objAssembly = System.Reflection.Assembly.GetAssembly(System.Activator.CreateInstance(strAssemblyNameOrPath, strTypeName).Unwrap.GetType)
                        Catch ex As System.Exception
                            objAssembly = Nothing
                        End Try
                End Select
            End If
            ' An unresolved assembly returns Nothing without any message.
            If objAssembly Is Nothing Then CallMethodByName = Nothing : Exit Function

            objMethodInfo = clsReflection.FindMethodInAssembly(objAssembly, strTypeName, strMethodName, strMethodParamSignTypNameList)
            If objMethodInfo Is Nothing Then CallMethodByName = Nothing : Exit Function

            ReDim arrArgs(-1)
            If strArgsArr.Length > 0 Then
                ReDim arrArgs(strArgsArr.Length - 1)
                ' Each argument is converted to the type of the found method's parameter, also with
                ' "$AutoDetect$". More arguments than parameters make the indexing throw, which
                ' the catch reports.
                For i As Integer = 0 To strArgsArr.Length - 1
                    'hier soll kein Automatismus notwendig sein, sondern die Übergabe des Parameterstrings kontrolliert erfolgen!
                    arrArgs(i) = Convert.ChangeType(strArgsArr(i), objMethodInfo.GetParameters(i).ParameterType)
                Next
            End If

            ' A new instance is created with the parameterless constructor on every call.
            ' CallByName then picks the overload again by name from the converted arguments, not
            ' from objMethodInfo.
            objClass = Activator.CreateInstance(objMethodInfo.DeclaringType)
            CallMethodByName = CallByName(objClass, strMethodName, CallType.Method, arrArgs)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            CallMethodByName = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Run Method on Object created on Class From Assembly Name Or Path  (Public Interface Function: COM)
    ''' </summary>
    ''' <param name="strAssemblyNameOrPath">Assemblyname Or Path (Keywords allowed: "$EXECUTING$", $CALLING$, $PARENT$, $ENTRY$ ... CALLING and PARENT are the same (only referencing in this case)</param>
    ''' <param name="strTypeName">Type FullQualified Name (NamespaceName.TypeName)</param>
    ''' <param name="strMethodName">Methodname</param>
    ''' <param name="strMethodParamSignTypNameList">Method-Param-List (: separated, without blanks)</param>
    ''' <param name="strArgsArr">Argument-Array of String (auto-converted by parameter-list!)</param>
    ''' <returns>Function-Result (Object)</returns>
    ''' <remarks>Usage with AddressOf</remarks>
    <ComVisible(True)>
    Public Function CallMethodByNameOnAssemblyNameCOM(strAssemblyNameOrPath As String, strTypeName As String, strMethodName As String, strMethodParamSignTypNameList As String, ByRef strArgsArr As String()) As Object
        CallMethodByNameOnAssemblyNameCOM = CallMethodByName(strAssemblyNameOrPath, strTypeName, strMethodName, strMethodParamSignTypNameList, strArgsArr)
    End Function

    ''' <summary>
    ''' Find Method in Assembly, created on Class, and return type information of parameters
    ''' </summary>
    ''' <param name="asm">Assembly (with path-qualification)</param>
    ''' <param name="strTypeName">Type FullQualified Name (NamespaceName.TypeName)</param>
    ''' <param name="strMethodName">Methodname</param>
    ''' <param name="strMethodParamSignTypNameList">Method-Param-List (: separated, without blanks, $AutoDetect$ as string is allowed, $Auto$ as strMethodParamSignTypNameList means only With no Parameters And with no Type-Restriction possible)</param>
    ''' <returns>Function-Methodinfo-List (empty if method With given name And parameter-list could Not be found in assembly)</returns>
    <ComVisible(False)>
    Public Shared Function FindMethodInAssembly(asm As Assembly, strTypeName As String, strMethodName As String, Optional strMethodParamSignTypNameList As String = "$AutoDetect$") As MethodInfo
        ' Three modes: an explicit type list needs an exact signature match, "$AutoDetect$" takes
        ' the first public method with that name in any case, and an empty list finds only the
        ' parameterless overload.
        Try
            Dim arrMiParamList() As System.Type
            Dim arrParamTypes() As String
            Dim objType As System.Type
            Dim objMethodInfo As System.Reflection.MethodInfo = Nothing

            ' The type name must be the full namespace-qualified name. An unknown name returns
            ' Nothing without a message.
            objType = asm.GetType(strTypeName)
            If objType Is Nothing Then FindMethodInAssembly = Nothing : Exit Function
            If Not (String.IsNullOrEmpty(strMethodParamSignTypNameList)) Then
                If (Not (strMethodParamSignTypNameList.Equals("$AutoDetect$", StringComparison.OrdinalIgnoreCase))) Then
                    arrParamTypes = Split(strMethodParamSignTypNameList.Replace(",", ";"), ";")
                    ReDim arrMiParamList(arrParamTypes.Length - 1)
                    For i As Integer = 0 To arrParamTypes.Length - 1
                        ' A name that does not resolve leaves Nothing in the array. GetMethod then
                        ' throws ArgumentNullException, and the catch reports it and returns
                        ' Nothing.
                        arrMiParamList(i) = System.Type.GetType(arrParamTypes(i))
                    Next
                    objMethodInfo = objType.GetMethod(strMethodName, arrMiParamList)
                Else
                    ReDim arrMiParamList(-1) 'type-argnument-list Empty... = meta-matching (Powershell-way)
                    objMethodInfo = Nothing
                    ' GetMethods returns public methods in no fixed order, so with overloads it is
                    ' not defined which one is found.
                    For Each mi As MethodInfo In objType.GetMethods
                        If mi.Name.Equals(strMethodName, StringComparison.OrdinalIgnoreCase) Then
                            objMethodInfo = mi
                            Exit For
                        End If
                    Next
                    If Not objMethodInfo Is Nothing Then
                        Dim arrParams = objMethodInfo.GetParameters
                        If arrParams.Length > 0 Then
                            strMethodParamSignTypNameList = ""
                            For Each p As ParameterInfo In arrParams
                                strMethodParamSignTypNameList &= p.ParameterType.FullName
                                strMethodParamSignTypNameList &= ";"
                            Next
                            strMethodParamSignTypNameList = strMethodParamSignTypNameList.Substring(0, strMethodParamSignTypNameList.Length - 1)
                        Else
                            strMethodParamSignTypNameList = ""
                        End If
                    Else
                        objMethodInfo = Nothing
                    End If
                End If
            Else
                ReDim arrMiParamList(-1)
                ' An empty type array matches only the overload without parameters.
                objMethodInfo = objType.GetMethod(strMethodName, arrMiParamList)
            End If
            FindMethodInAssembly = objMethodInfo

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            FindMethodInAssembly = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Ermittelt den .Net-Parametertyp der angefragten Methode im Übergebenen Methoden-Modul
    ''' </summary>
    ''' <param name="mi">Method-Info (Methoden-Info und Modul)</param>
    ''' <param name="intParamPosition">Position des angefragten Parameters</param>
    ''' <returns>.Net-Parametertyp der angefragten Methode im Übergebenen Methoden-Modul</returns>
    <ComVisible(False)>
    Public Shared Function GetMethodParameterType(mi As MethodInfo, intParamPosition As Integer) As [Type] 'Get Method Parameter Type (Public Interface Function)
        ' An out-of-range position returns Nothing quietly through the inner catch. Only a failure
        ' outside it, such as mi being Nothing, shows a message.
        Try
            Dim arrParams() As ParameterInfo = mi.GetParameters
            Try
                Dim p As ParameterInfo = arrParams(intParamPosition)
                GetMethodParameterType = p.ParameterType
            Catch ex As Exception
                GetMethodParameterType = Nothing
            End Try
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            GetMethodParameterType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Ermittelt den .Net-Parametertyp der angefragten Methode im Übergebenen Methoden-Modul (Signatur-Methode-über-Parameter-Name)
    ''' </summary>
    ''' <param name="mi">Method-Info (Methoden-Info und Modul)</param>
    ''' <param name="strParamName">Signaturname (Position) des Parameters (Visual Basic macht keinen Unterschied. In anderen Sprachen sind diese Signaturen unterscheidend zu behandeln.</param>
    ''' <returns>.Net-Parametertyp der angefragten Methode im Übergebenen Methoden-Modul</returns>
    <ComVisible(False)>
    Public Shared Function GetMethodParameterType(mi As MethodInfo, strParamName As String) As [Type] 'Get Method Parameter Type by Name (Signatur) (Public Interface Function)
        Try
            Dim arrParams() As ParameterInfo = mi.GetParameters
            Try
                ' The "name" is converted with CInt and used as a position: "0" is the first
                ' parameter, and non-numeric text returns Nothing.
                Dim p As ParameterInfo = arrParams(CInt(strParamName))
                GetMethodParameterType = p.ParameterType
            Catch ex As Exception
                GetMethodParameterType = Nothing
            End Try
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            GetMethodParameterType = Nothing
        End Try
    End Function

End Class
