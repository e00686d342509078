Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FieldType
Imports System.Math
Imports System.IO
Imports System.Web
Imports System.Text

''' <summary>
''' COM clients only see instance members of this class. Shared helpers are marked
''' ComVisible(False), and the *COM instance methods forward to them.
''' </summary>
<ComClass()>
<ComVisible(True)>
Public Class clsString

    ''' <summary>
    ''' VbCRLF *2
    ''' </summary>
    ''' <remarks></remarks>
    Public Const vbCrLf2x As String = vbCrLf & vbCrLf

    ''' <summary>
    ''' VbCrLf *3
    ''' </summary>
    ''' <remarks></remarks>
    Public Const vbCrLf3x As String = vbCrLf & vbCrLf & vbCrLf
    ''' <summary>
    ''' VbCrLf *4
    ''' </summary>
    ''' <remarks></remarks>
    Public Const vbCrLf4x As String = vbCrLf & vbCrLf & vbCrLf & vbCrLf

    Public Const conSpecChr_Haken As String = "✓"
    Public Const conSpecChr_Haken_Fett As String = "✔"
    Public Const conSpecChr_KreuzNein As String = "✕"
    Public Const conSpecChr_KreuzNein_Fett As String = "✖"
    Public Const conSpecChr_PfeilRechts_Dick As String = "➔"

    ''' <summary>
    ''' Get left substring wihtout error if string length is less than demanded length
    ''' </summary>
    ''' <param name="strIn">Input string</param>
    ''' <param name="intLen">Required length</param>
    ''' <returns>Substring</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function LeftSubstring(ByVal strIn As String, ByVal intLen As Integer) As String

        ' Only the upper bound is clamped. A negative length still throws.
        If intLen > strIn.Length Then
            intLen = strIn.Length
        End If
        Return strIn.Substring(0, intLen)

    End Function

    ''' <summary>
    ''' Get right substring wihtout error if string length is less than demanded length
    ''' </summary>
    ''' <param name="strIn">Input string</param>
    ''' <param name="intLen">Required length</param>
    ''' <returns>Substring</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function RightSubstring(ByVal strIn As String, ByVal intLen As Integer) As String

        If intLen > strIn.Length Then
            intLen = strIn.Length
        End If
        Return strIn.Substring(strIn.Length - intLen)

    End Function

    ''' <summary>
    ''' Get substring wihtout error if string length is less than demanded length
    ''' </summary>
    ''' <param name="strIn">Input string</param>
    ''' <param name="intLen">Required length</param>
    ''' <returns>Substring</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function MidSubstring(ByVal strIn As String, ByVal intStart As Integer, ByVal intLen As Integer) As String

        ' intStart is zero-based, unlike VB Mid. A start past the last character gives "", and a
        ' too-long length is shortened to the rest of the string.
        If intStart > strIn.Length - 1 Then Return ""
        If intLen > strIn.Length - intStart Then
            intLen = strIn.Length - intStart
        End If
        Return strIn.Substring(intStart, intLen)

    End Function

    ''' <summary>
    ''' My enhancement for Trim():
    ''' - Length check removed
    ''' - trimming mode enhanced
    ''' </summary>
    ''' <param name="strIn">Input string</param>
    ''' <param name="strMode_LR_L_R">LR: trim left and right OR L: left only OR R: right only</param>
    ''' <returns>Trimmed string</returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Function TrimWhiteSpaceCOM(ByVal strIn As String,
                                      Optional ByVal strMode_LR_L_R As String = "LR",
                                      Optional ByVal blnRetNullStrForNothing As Boolean = True) As String

        ' Nothing is mapped to "" only while the flag is set. With the flag off, Nothing reaches
        ' Trim and throws.
        If blnRetNullStrForNothing AndAlso String.IsNullOrEmpty(strIn) Then Return ""

        Select Case strMode_LR_L_R.ToUpper
            Case "LR", "RL", "ALL", "BOTH"
                Return strIn.Trim

            Case "L", "LEFT", "START", "S"
                Return strIn.TrimStart

            Case "R", "RIGHT", "END", "E"
                Return strIn.TrimEnd

        End Select

        ' An unknown mode returns the input unchanged instead of raising an error.
        Return strIn

    End Function

    ''' <summary>
    ''' Trim on char list
    ''' </summary>
    ''' <param name="strIn">Input</param>
    ''' <param name="strCharsToTrim">List of chars to trim</param>
    ''' <param name="strMode_LR_L_R">LR: trim left and right OR L: left only OR R: right only</param>
    ''' <returns>Trimmed string</returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Function TrimOnCharList(ByVal strIn As String,
                                   Optional ByVal strCharsToTrim As String = " ",
                                   Optional ByVal strMode_LR_L_R As String = "LR",
                                   Optional ByVal strRetOnError As String = "$ERROR$") As String


        Dim strRet As String

        Try
            ' ====================================================================================================

            If String.IsNullOrEmpty(strIn) Then
                Return strIn
            End If

            ' An empty character list must return early: Trim with an empty array would trim
            ' whitespace instead of nothing.
            If strCharsToTrim.Length = 0 Then
                Return strIn
            End If

            Dim trimAry(strCharsToTrim.Length - 1) As Char
            Dim intIdx As Integer = 0
            For Each chr As Char In strCharsToTrim
                trimAry(intIdx) = chr
                intIdx += 1
            Next

            ' ----------------------------------------------------------------------------------------------------
            Select Case strMode_LR_L_R.ToUpper

                Case "LR", "RL", "ALL", "BOTH"
                    strRet = strIn.Trim(trimAry)

                Case "L", "LEFT", "START", "S"
                    strRet = strIn.TrimStart(trimAry)

                Case "R", "RIGHT", "END", "E"
                    strRet = strIn.TrimEnd(trimAry)

                Case Else  ' should not happen
                    strRet = strIn

            End Select


            ' ====================================================================================================
            Return strRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return strRetOnError
        End Try
    End Function

    Public Function TrimOnKeyCodeRange(ByVal strIn As String,
                                       ByVal intFromKeyCode As Integer,
                                       ByVal intToKeyCode As Integer,
                                       Optional ByVal strMode_LR_L_R As String = "LR",
                                       Optional ByVal strRetOnError As String = "$ERROR$") As String


        Dim strRet As String

        Try
            ' ====================================================================================================

            If String.IsNullOrEmpty(strIn) Then
                Return strIn
            End If

            ' The range is inclusive and may be given in either order. 0 to 31 trims the 32
            ' control characters below the space.
            Dim trimAry() As Char = GetCharArrOnKeyCodeRange(intFromKeyCode, intToKeyCode)

            Select Case strMode_LR_L_R.ToUpper

                Case "LR", "RL", "ALL", "BOTH"
                    strRet = strIn.Trim(trimAry)

                Case "L", "LEFT", "START", "S"
                    strRet = strIn.TrimStart(trimAry)

                Case "R", "RIGHT", "END", "E"
                    strRet = strIn.TrimEnd(trimAry)

                Case Else  ' should not happen
                    strRet = strIn

            End Select


            ' ====================================================================================================
            Return strRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return strRetOnError
        End Try
    End Function

    ''' <summary>
    ''' Trim to alphanumeric ASCII char [a-zA-Z0-9]
    ''' </summary>
    ''' <param name="strIn">Input</param>
    ''' <returns>Trimmed</returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Function TrimToAlphanumeric(ByVal strIn As String) As String

        Try
            ' Only ASCII letters and digits are kept, so umlauts and accented letters are removed.
            ' Nothing input throws inside Regex.Replace and is answered with Nothing.
            Dim strRet As String = Regex.Replace(strIn, "[^a-zA-Z0-9]", "")
            Return strRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Trim to alpha ASCII char [a-zA-Z]
    ''' </summary>
    ''' <param name="strIn">Input</param>
    ''' <returns>Trimmed</returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Function TrimToAlpha(ByVal strIn As String) As String

        Try
            Dim strRet As String = Regex.Replace(strIn, "[^a-zA-Z]", "")
            Return strRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Trim to numeric ASCII char [0-9]
    ''' </summary>
    ''' <param name="strIn">Input</param>
    ''' <returns>Trimmed</returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Function TrimToNumeric(ByVal strIn As String) As String

        Try
            Dim strRet As String = Regex.Replace(strIn, "[^0-9]", "")
            Return strRet

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing

        End Try
    End Function


    ''' <summary>
    ''' PadLeft()
    ''' </summary>
    ''' <param name="strIn">Input</param>
    ''' <param name="intTotalWidth">Total width</param>
    ''' <param name="strPaddingChar">Padding char</param>
    ''' <returns>Padded lefthandside</returns>
    ''' <remarks></remarks>
    Public Function PadLeftCOM(ByVal strIn As String,
                               ByVal intTotalWidth As Integer,
                               Optional ByVal strPaddingChar As String = " ") As String

        ' Only the first character of strPaddingChar is used, and an empty string throws. A width
        ' not above the current length returns the input unchanged.
        Return strIn.PadLeft(intTotalWidth, strPaddingChar(0))

    End Function

    ''' <summary>
    ''' PadRight()
    ''' </summary>
    ''' <param name="strIn">Input</param>
    ''' <param name="intTotalWidth">Total width</param>
    ''' <param name="strPaddingChar">Padding char</param>
    ''' <returns>Padded righthandside</returns>
    ''' <remarks></remarks>
    Public Function PadRightCOM(ByVal strIn As String,
                                ByVal intTotalWidth As Integer,
                                Optional ByVal strPaddingChar As String = " ") As String

        Return strIn.PadRight(intTotalWidth, strPaddingChar(0))

    End Function

    ''' <summary>
    ''' Value list string -> list of strings
    ''' </summary>
    ''' <param name="strValueList">Value list string</param>
    ''' <param name="strSepChar">Seperator char</param>
    ''' <returns>List of value strings</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function ValueListStringToList(ByVal strValueList As String, ByVal strSepChar As String,
                                                 Optional ByVal blnTrimValues As Boolean = True,
                                                 Optional ByVal blnRemoveTrailingSepCharsFirst As Boolean = False,
                                                 Optional ByVal blnRemoveEmptyOnes As Boolean = False) As List(Of String)

        Dim L As New List(Of String)

        Try
            ' ====================================================================================================

            If blnRemoveTrailingSepCharsFirst Then
                ' Despite the parameter name, separators are stripped from both the start and the
                ' end. This keeps ";a;b;" from producing empty first and last values.
                Do While strValueList.StartsWith(strSepChar)
                    strValueList = strValueList.Substring(strSepChar.Length)
                Loop
                Do While strValueList.EndsWith(strSepChar)
                    strValueList = strValueList.Substring(0, strValueList.Length - strSepChar.Length)
                Loop
            End If

            ' Only the first character of strSepChar splits the values, while the stripping above
            ' matches the whole separator string.
            Dim saryValues() As String = strValueList.Split(CChar(strSepChar))
            For Each strValue As String In saryValues
                If blnTrimValues Then
                    strValue = strValue.Trim
                End If
                ' Emptiness is checked after the optional trim, so whitespace-only values are
                ' dropped too when both options are set.
                If blnRemoveEmptyOnes AndAlso String.IsNullOrEmpty(strValue) Then
                    Continue For  ' Schleifeninhalt jetzt verlassen, d.h. leeren Wert nicht aufnehmen
                End If
                L.Add(strValue)
            Next

            ' ====================================================================================================
            Return L

        Catch ex As Exception
            ' Returns Nothing rather than an empty list on failure, so callers must check for
            ' Nothing.
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Instance wrapper so COM clients, which cannot call Shared members, reach
    ''' ValueListStringToList. The list is returned as Object.
    ''' </summary>
    Public Function ValueListStringToListCOM(ByVal strValueList As String,
                                             ByVal strSepChar As String,
                                             Optional ByVal blnTrimValues As Boolean = True,
                                             Optional ByVal blnRemoveTrailingSepCharsFirst As Boolean = False,
                                             Optional ByVal blnRemoveEmptyOnes As Boolean = False) As Object

        Return ValueListStringToList(strValueList, strSepChar, blnTrimValues, blnRemoveTrailingSepCharsFirst, blnRemoveEmptyOnes)
    End Function

    ''' <summary>
    ''' generierte Value-List-String aus dem Inhalt einer Liste erstellen (in Form: "V1;V2;V3...")
    ''' </summary>
    ''' <param name="L">Liste</param>
    ''' <param name="strSepChar">Separator </param>
    ''' <param name="strValueEncloseChar">optionale Umschlüsselungszeichen</param>
    ''' <param name="strRetIfListIsEmpty">Wert der zurückgeliefert werden soll, wenn Liste leer ist</param>
    ''' <returns>generierter Value-List-String, "" wenn Liste leer</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function ListToValueListString(ByVal L As List(Of String),
                                                 Optional ByVal strSepChar As String = ";",
                                                 Optional ByVal strValueEncloseChar As String = "",
                                                 Optional ByVal strRetIfListIsEmpty As String = "") As String

        Dim sb As New StringBuilder()

        Try
            ' ====================================================================================================

            If L IsNot Nothing AndAlso L.Count > 0 Then
                Dim i As Integer
                For i = 0 To L.Count - 1
                    ' Every value is followed by the separator, and the last one is removed below.
                    ' ["a","b"] with ";" and "'" gives 'a';'b'. Enclose characters inside a value
                    ' are not escaped.
                    sb.Append(strValueEncloseChar + L(i) + strValueEncloseChar + strSepChar)
                Next
                sb.Remove(sb.Length - strSepChar.Length, strSepChar.Length)

                Return sb.ToString
            Else
                Return strRetIfListIsEmpty
            End If

            ' ====================================================================================================

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' generierte Value-List-String aus dem Inhalt einer Liste erstellen (in Form: "V1;V2;V3...")
    ''' </summary>
    ''' <param name="L">Liste</param>
    ''' <param name="strSepChar">Separator </param>
    ''' <param name="strValueEncloseChar">optionale Umschlüsselungszeichen</param>
    ''' <param name="strRetIfListIsEmpty">Wert der zurückgeliefert werden soll, wenn Liste leer ist</param>
    ''' <returns>generierter Value-List-String, "" wenn Liste leer</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function ListToValueListString(ByVal L As List(Of Object),
                                                 Optional ByVal strSepChar As String = ";",
                                                 Optional ByVal strValueEncloseChar As String = "",
                                                 Optional ByVal strRetIfListIsEmpty As String = "") As String

        Dim sb As New StringBuilder()

        Try
            ' ====================================================================================================

            If L IsNot Nothing AndAlso L.Count > 0 Then
                Dim i As Integer
                For i = 0 To L.Count - 1
                    ' A Nothing element throws on ToString, so the whole call ends in the Catch
                    ' and returns Nothing.
                    sb.Append(strValueEncloseChar + L(i).ToString + strValueEncloseChar + strSepChar)
                Next
                sb.Remove(sb.Length - strSepChar.Length, strSepChar.Length)

                Return sb.ToString
            Else
                Return strRetIfListIsEmpty
            End If

            ' ====================================================================================================

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' generierte Value-List-String aus dem Inhalt einer Liste erstellen (in Form: "V1;V2;V3...")
    ''' </summary>
    ''' <param name="L">Liste</param>
    ''' <param name="strSepChar">Separator </param>
    ''' <param name="strValueEncloseChar">optionale Umschlüsselungszeichen</param>
    ''' <param name="strRetIfListIsEmpty">Wert der zurückgeliefert werden soll, wenn Liste leer ist</param>
    ''' <returns>generierter Value-List-String, "" wenn Liste leer</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function ListToValueListString(ByVal L As List(Of Integer),
                                                 Optional ByVal strSepChar As String = ";",
                                                 Optional ByVal strValueEncloseChar As String = "",
                                                 Optional ByVal strRetIfListIsEmpty As String = "") As String

        Dim sb As New StringBuilder()

        Try
            ' ====================================================================================================

            If L IsNot Nothing AndAlso L.Count > 0 Then
                Dim i As Integer
                For i = 0 To L.Count - 1
                    sb.Append(strValueEncloseChar + L(i).ToString + strValueEncloseChar + strSepChar)
                Next
                sb.Remove(sb.Length - strSepChar.Length, strSepChar.Length)

                Return sb.ToString
            Else
                Return strRetIfListIsEmpty
            End If

            ' ====================================================================================================

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Remove overall occurrences of one string from outer zones of another strings
    ''' </summary>
    ''' <param name="strIN">Input string</param>
    ''' <param name="strToCutOff">String to cut off</param>
    ''' <param name="intCutLeftRight">Where to cut (default: both sides)</param>
    ''' <param name="blnIgnoreCase">Ignore case, optional, default: true</param>
    ''' <returns>Changed input string</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function CutString(ByVal strIN As String, ByVal strToCutOff As String,
                                     Optional ByVal intCutLeftRight As clsEnums.CutStringLeftRightEnum = clsEnums.CutStringLeftRightEnum.CutStringBoth,
                                     Optional ByVal blnIgnoreCase As Boolean = True,
                                     Optional ByVal blnTrimFirst As Boolean = False,
                                     Optional ByVal intCutXtimesOnly As Integer = -1,
                                     Optional ByRef intRet_CutCnt As Integer = 0) As String

        Dim strAuxStr As String = ""

        Try
            ' ====================================================================================================
            intRet_CutCnt = 0
            If String.IsNullOrEmpty(strIN) Then
                Return strIN
            End If

            ' -1 means no limit. The counter is shared by both sides, so the limit caps the total
            ' number of cuts, not the cuts per side.
            If intCutXtimesOnly = -1 Then intCutXtimesOnly = Int32.MaxValue

            If blnTrimFirst Then
                strIN = strIN.Trim
            End If

            ' The mode is a flag value, so both sides can be cut in one call. The left side is
            ' always cut first.
            If (intCutLeftRight And clsEnums.CutStringLeftRightEnum.CutStringLeft) = clsEnums.CutStringLeftRightEnum.CutStringLeft Then
                Do
                    If strIN.Length < strToCutOff.Length Then Exit Do

                    ' Trimming again after each cut exposes the next occurrence when whitespace
                    ' separated it. CutString("x x abc x", "x", both sides, trim) gives "abc" with
                    ' intRet_CutCnt = 3.
                    If blnTrimFirst Then
                        strIN = strIN.Trim
                        If strIN.Length < strToCutOff.Length Then Exit Do
                    End If
                    strAuxStr = strIN.Substring(0, strToCutOff.Length)
                    ' blnIgnoreCase is passed straight to String.Compare, which compares
                    ' culture-sensitively.
                    If intRet_CutCnt < intCutXtimesOnly AndAlso String.Compare(strAuxStr, strToCutOff, blnIgnoreCase) = 0 Then
                        strIN = strIN.Substring(strToCutOff.Length)
                        intRet_CutCnt += 1
                    Else
                        Exit Do
                    End If
                Loop
            End If

            If (intCutLeftRight And clsEnums.CutStringLeftRightEnum.CutStringRight) = clsEnums.CutStringLeftRightEnum.CutStringRight Then
                Do
                    If strIN.Length < strToCutOff.Length Then Exit Do

                    If blnTrimFirst Then
                        strIN = strIN.Trim
                        If strIN.Length < strToCutOff.Length Then Exit Do
                    End If
                    strAuxStr = strIN.Substring(strIN.Length - strToCutOff.Length, strToCutOff.Length)
                    If intRet_CutCnt < intCutXtimesOnly AndAlso String.Compare(strAuxStr, strToCutOff, blnIgnoreCase) = 0 Then
                        strIN = strIN.Substring(0, strIN.Length - strToCutOff.Length)
                        intRet_CutCnt += 1
                    Else
                        Exit Do
                    End If
                Loop
            End If

            ' ====================================================================================================
            Return strIN

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Finds the next separator that is not inside a quoted text field, searching from
    ''' intStartIndex. Returns intRetOnNotFound when the start lies past the end or no such
    ''' separator exists.
    ''' </summary>
    Public Function FindNextSepCharIndex(ByRef strDataLine As String,
                                         ByRef strSepChar As String,
                                         Optional ByVal intStartIndex As Integer = 0,
                                         Optional ByVal strTextFldQuoteChar As String = """",
                                         Optional ByVal intRetOnNotFound As Integer = -1) As Integer

        Dim intFoundIdx As Integer
        Dim auxStr As String

        ' ====================================================================================================

        If intStartIndex >= strDataLine.Length Then
            Return intRetOnNotFound
        End If

        intFoundIdx = strDataLine.IndexOf(strSepChar, intStartIndex)
        If intFoundIdx < 0 Then
            Return intRetOnNotFound   ' not found
        End If
        ' Without a quote string every separator counts, so the first hit is the answer.
        If String.IsNullOrEmpty(strTextFldQuoteChar) Then
            Return intFoundIdx
        End If

        ' Quote char identified ----------------------------------------------------------------------------------
        Do
            auxStr = strDataLine.Substring(intStartIndex, intFoundIdx - intStartIndex)
            ' The length lost by removing the quote string counts the quote characters between the
            ' start and this separator. An odd count means the separator lies inside a quoted
            ' field. For "a;b";c from index 0, the ';' at 2 follows one quote and is skipped; the
            ' ';' at 5 follows two quotes and is returned.
            If (auxStr.Length - auxStr.Replace(strTextFldQuoteChar, "").Length) Mod 2 = 0 Then
                Return intFoundIdx   ' checked quote char cnt is "0" or even, error case should not happen
            End If

            ' Only separators after the rejected one are tried. The count is always taken again
            ' from intStartIndex.
            intFoundIdx = strDataLine.IndexOf(strSepChar, intFoundIdx + 1)
            If intFoundIdx < 0 Then
                Return intRetOnNotFound
            End If
        Loop


    End Function


    ''' <summary>
    ''' Retrieve data line field values from a data file line, handles quoted textfields
    ''' </summary>
    ''' <param name="strDataLine">String to be analysed</param>
    ''' <param name="strSepChar">Seperator char</param>
    ''' <param name="strTextFldQuoteChar">Text field quote char (optional, default: """")</param>
    ''' <param name="blnQuoteCharErrFound">Returns true if an error was found when removing quote chars</param>
    ''' <param name="blnTrimWhiteSpace">Trim white space chars from start and end of each value (optional, default: true)</param>
    ''' <param name="blnRemoveQuoteCharFromValue">Removes quote chars from value if both quote chars are at the start and end of a value (optional, default: true)</param>
    ''' <returns>Result values list</returns>
    ''' <remarks></remarks>
    Public Function GetDataLineFieldValues(ByRef strDataLine As String,
                                           ByRef strSepChar As String,
                                           Optional ByRef strTextFldQuoteChar As String = """",
                                           Optional ByRef blnQuoteCharErrFound As Boolean = False,
                                           Optional ByVal blnTrimWhiteSpace As Boolean = True,
                                           Optional ByVal blnRemoveQuoteCharFromValue As Boolean = True) As String()

        Dim i As Integer
        Dim fldMax As Integer
        Dim values As String()
        Dim L As New List(Of String)
        Dim auxStr As String


        ' ====================================================================================================
        ' ***** Split the input data line by the seperator char *****
        values = strDataLine.Split(New String() {strSepChar}, StringSplitOptions.None)
        fldMax = values.Length - 1

        ' ***** handle quoted fields *****
        blnQuoteCharErrFound = False
        ' Splitting first and re-joining afterwards lets quoted fields contain the separator. For
        ' a;"b;c";d the parts a, "b, c, d are merged back into a, "b;c", d.
        For i = 0 To fldMax
            auxStr = values(i)
            If Not String.IsNullOrEmpty(strTextFldQuoteChar) Then
                ' check if a field is quoted (= uneven cnt of quoting chars in the text field string) ----------
                If (auxStr.Length - auxStr.Replace(strTextFldQuoteChar, "").Length) Mod 2 <> 0 Then
                    ' If a field is quoted subsequent fields will be appended until uneven quoting char cnt is over ---
                    Do
                        ' append subsequent splitted string with the sep char again ---------------------------------
                        i += 1
                        ' An odd quote count that never evens out sets the error flag. The rest of
                        ' the line is then kept in this last value.
                        If i > fldMax Then
                            blnQuoteCharErrFound = True
                            Exit Do
                        End If

                        ' Advancing i inside the body makes the For loop carry on after the merged
                        ' parts, so each part lands in only one value. The separator consumed by
                        ' Split is put back between them.
                        auxStr += strSepChar + values(i)
                        ' check if the text field string is fully appended (= even quoting char cnt) -----------------
                        If (auxStr.Length - auxStr.Replace(strTextFldQuoteChar, "").Length) Mod 2 = 0 Then
                            Exit Do
                        End If

                    Loop
                End If
            End If


            ' ***** Trim white space? *****
            If blnTrimWhiteSpace Then
                ' Trimming comes before quote removal, so a value like  "x"  with padding outside
                ' the quotes still loses its quotes. Spaces inside the quotes are kept.
                auxStr = auxStr.Trim
            End If

            ' ***** remove qoute char? *****
            If blnRemoveQuoteCharFromValue AndAlso Not String.IsNullOrEmpty(strTextFldQuoteChar) Then
                ' Quotes are removed only when they stand at both ends. Quotes inside the value
                ' stay as they are.
                If auxStr.Length > 1 AndAlso auxStr.StartsWith(strTextFldQuoteChar) AndAlso auxStr.EndsWith(strTextFldQuoteChar) Then
                    auxStr = auxStr.Substring(1, auxStr.Length - 2)
                End If
            End If

            L.Add(auxStr)
        Next i

        ' ====================================================================================================
        Return L.ToArray

    End Function


    ''' <summary>
    ''' Split a CSV line to values
    ''' </summary>
    ''' <param name="strCSVLine">Input string</param>
    ''' <param name="strSepCharList">Seperator char list</param>
    ''' <param name="blnHasFieldsEnclosedInQuotes">Has fields enclosed in quotes</param>
    ''' <param name="strRetOnError">Rerturn on error</param>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function SplitCSVLineToValues(
        ByVal strCSVLine As String,
        Optional ByVal strSepCharList As String = ";",
        Optional ByVal blnHasFieldsEnclosedInQuotes As Boolean = True,
        Optional ByVal blnTrimWhiteSpace As Boolean = False,
        Optional ByVal strEncNoOrName As String = "utf-8",
        Optional ByVal strRetOnError As String() = Nothing
        ) As String()


        Dim ms As MemoryStream
        Dim parser As TextFieldParser = Nothing

        Try
            ' ****************************************************************************************************

            ms = New MemoryStream(clsEncoding.GetEncodingFromEncodingNoOrName(strEncNoOrName).GetBytes(strCSVLine))
            ' The line is encoded into a memory stream because TextFieldParser reads from a stream
            ' or file, not from a string.

            parser = New TextFieldParser(ms)
            With parser
                .TextFieldType = FieldType.Delimited
                .HasFieldsEnclosedInQuotes = blnHasFieldsEnclosedInQuotes
                ' The separator list is itself split on spaces, so "; ," gives the two delimiters
                ' ";" and ",". A space can therefore never be one of the delimiters.
                .SetDelimiters(Split(strSepCharList, " "))
                .TrimWhiteSpace = blnTrimWhiteSpace

            End With

            ' Only the first record is returned. A line with a line break outside quotes yields
            ' only its first part.
            Return parser.ReadFields()

            ' ****************************************************************************************************

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return strRetOnError

        Finally
            If parser IsNot Nothing Then
                parser.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Cut any character which is no digit at the end beginning at the utmost right position
    ''' </summary>
    ''' <param name="str">String</param>
    ''' <returns>String</returns>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Shared Function CutNonNumericEndChar(ByVal str As String) As String

        Dim i As Integer
        Dim auxStr As String
        Dim strRet As String = clsNullAndNothing.Nothing2NullStr(str)

        ' ======================================================================

        For i = Len(strRet) - 1 To 0 Step -1
            ' IsNumeric decides per single character whether the cut stops.
            auxStr = Right(strRet, 1)
            If Not IsNumeric(auxStr) Then
                ' On each pass strRet has i+1 characters, so Left(strRet, i) drops exactly the
                ' last one. "12ab" becomes "12"; a string without any numeric character becomes
                ' "".
                strRet = Left(strRet, i)
            Else
                Exit For
            End If
        Next i

        ' ======================================================================

        Return strRet

    End Function

    ''' <summary>
    ''' Cut any characters which are not digits at the start (from left to right) up to the first numeric char
    ''' </summary>
    ''' <param name="str">String</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Shared Function CutNonNumericStartChar(ByVal str As String) As String

        Try
            Dim i As Integer
            Dim auxStr As String
            Dim strRet As String = clsNullAndNothing.Nothing2NullStr(str)

            ' ======================================================================

            For i = 0 To Len(strRet) - 1
                auxStr = Left(strRet, 1)
                If Not IsNumeric(auxStr) Then
                    ' Mid is 1-based, so Mid(strRet, 2) drops the first character. The loop runs
                    ' at most the original length, which is enough to empty the string.
                    strRet = Mid(strRet, 2)
                Else
                    Exit For
                End If
            Next i

            ' ======================================================================

            Return strRet

        Catch
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Add blanks on left or right if string is shorter than required length
    ''' </summary>
    ''' <param name="strS">String</param>
    ''' <param name="intToLen">Intended length to be reached</param>
    ''' <param name="strAddOnLOrR">Add blanks to left or to right?</param>
    ''' <returns>String after blank adding</returns>
    Public Shared Function AddSpacesToFixLen(ByVal strS As String, ByVal intToLen As Integer,
                                             Optional ByVal strAddOnLOrR As String = "R") As String

        ' The string is never truncated. Any mode other than L or R returns it unchanged.
        Select Case strAddOnLOrR.ToUpper
            Case "L"
                Return strS.PadLeft(intToLen)
            Case "R"
                Return strS.PadRight(intToLen)
            Case Else
                Return strS
        End Select
    End Function



    ''' <summary>
    ''' List of string contains a string
    ''' </summary>
    ''' <param name="L">List of string</param>
    ''' <param name="strToFind">String to find</param>
    ''' <returns>Bool of found</returns>
    Public Shared Function ListOfStringContains(L As List(Of String),
                                                 ByRef strToFind As String,
                                                 Optional ByVal intCompareMode As StringComparison = StringComparison.OrdinalIgnoreCase) As Boolean

        ' Faster method (if the search is case senitive)
        If L.Contains(strToFind) Then
            Return True
        End If

        For Each strT As String In L
            If strT.Equals(strToFind, intCompareMode) Then
                Return True
            End If
        Next strT

        Return False

    End Function

    ''' <summary>
    ''' Get string beween two strings
    ''' </summary>
    ''' <param name="strBase">Base string</param>
    ''' <param name="strStart">Start string</param>
    ''' <param name="strEnd">End string</param>
    ''' <returns>String between start and end string</returns>
    Public Shared Function GetStringBetween(ByVal strBase As String, ByVal strStart As String, ByVal strEnd As String,
                                            Optional ByVal intStartIdx As Integer = 0,
                                            Optional ByVal strRetOnError As String = "$ERROR$") As String

        Dim strAux As String = ""
        Dim intStartPos As Integer
        Dim intEndPos As Integer

        Try
            ' ===============================================================
            If String.IsNullOrEmpty(strBase) Then
                Return strBase
            End If
            ' A start index on or after the last character gives "" without searching.
            If intStartIdx >= strBase.Length - 1 Then
                Return ""
            End If

            ' Takes the first start marker at or after intStartIdx, then the first end marker
            ' after it. GetStringBetween("a[b]c", "[", "]") gives "b". A missing marker gives "",
            ' which differs from strRetOnError.
            intStartPos = strBase.IndexOf(strStart, intStartIdx)
            If intStartPos = -1 Then
                Return ""   ' Start string not found
            End If

            intStartPos += strStart.Length
            intEndPos = strBase.IndexOf(strEnd, intStartPos)
            If intEndPos = -1 Then
                Return ""   ' End string not found
            End If

            Return strBase.Substring(intStartPos, intEndPos - intStartPos)

            ' ===============================================================

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return strRetOnError

        End Try

    End Function

    ''' <summary>
    ''' Count a char in a string
    ''' </summary>
    ''' <param name="strIn">Input string</param>
    ''' <param name="chrToCount">Char to count</param>
    ''' <returns>Count</returns>
    Public Shared Function CountCharInStr(ByVal strIn As String, ByVal chrToCount As Char) As Integer

        Dim intReturn As Integer = 0
        For Each chr As Char In strIn.ToCharArray
            If chr.Equals(chrToCount) Then intReturn += 1
        Next chr
        Return intReturn

    End Function

    Public Function CountCharInStrCOM(ByVal strIn As String, ByVal chrToCount As String) As Integer

        ' COM passes the character as a string, and only its first character is counted. An empty
        ' string throws here, since this method has no handler.
        Return CountCharInStr(strIn, chrToCount.ToCharArray()(0))

    End Function

    ''' <summary>
    ''' The returned SecureString is not made read-only. The caller owns it and should dispose of
    ''' it.
    ''' </summary>
    Public Shared Function GetSecureString(ByVal password As String) As System.Security.SecureString

        Dim securePwd = New System.Security.SecureString()

        For Each c As Char In password
            securePwd.AppendChar(c)
        Next

        Return securePwd

    End Function


    ''' <summary>
    ''' Convert a string to a human readable string (e.g. unprintable chars are converted to ChrW())
    ''' </summary>
    ''' <param name="strInp">String to convert</param>
    ''' <param name="intLowerChrBorder">Unprintable char border (default: 32)</param>
    ''' <param name="intUpperChrBorder">Unprintable char on and above border (default: 127)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreateHumanReadableString(ByVal strInp As String,
                                                     Optional ByVal intLowerChrBorder As Integer = 32,
                                                     Optional ByVal intUpperChrBorder As Integer = 127) As String

        Dim chrI As Integer
        Dim strChr As String = ""

        Dim retSb As New System.Text.StringBuilder

        For Each chr As Char In strInp.ToCharArray
            chrI = AscW(chr)
            ' Both borders are inclusive. With the defaults the space (32) is shown as <ChrW(32)>
            ' too, and "é" (233) becomes <ChrW(233)(é)>, keeping the character visible next to its
            ' code.
            If chrI <= intLowerChrBorder Then
                strChr = "<ChrW(" + chrI.ToString + ")>"
            ElseIf chrI >= intUpperChrBorder Then
                strChr = "<ChrW(" + chrI.ToString + ")(" + chr.ToString + ")>"
            Else
                strChr = chr
            End If
            retSb.Append(strChr)
        Next chr

        Return retSb.ToString

    End Function

    Public Shared Function GetCharArrOnKeyCodeRange(intFromChrCode As Integer,
                                                    intToChrCode As Integer) As Char()


        Dim iChr As Integer
        Dim chrAry() As Char

        ' =============================================================================================================
        If intToChrCode < intFromChrCode Then
            ' Swapping makes a reversed range equal to the forward one.
            Dim intSwapVar As Integer = intToChrCode
            intToChrCode = intFromChrCode
            intFromChrCode = intSwapVar
        End If

        ' The array holds to - from + 1 characters. 65 to 67 gives A, B, C.
        chrAry = New Char(intToChrCode - intFromChrCode) {}
        For iChr = 0 To intToChrCode - intFromChrCode
            chrAry(iChr) = ChrW(intFromChrCode + iChr)
        Next iChr

        Return chrAry

    End Function


    ''' <summary>
    ''' Quote string
    ''' </summary>
    ''' <param name="strObjName">Object name to be quoted</param>
    ''' <param name="strQuoteChar">Quote char(s) (length required: 2*x) (default: [])</param>
    ''' <param name="blnSkipIfQuoteExists">Skip quoting if string is already quoted</param>
    ''' <param name="strRetOnError">Return string on error (default: $ERROR$</param>
    ''' <returns>Quoted string</returns>
    ''' <remarks></remarks>
    Public Shared Function QuoteString(ByVal strObjName As String,
                                       Optional ByVal strQuoteChar As String = "[]",
                                       Optional ByVal blnSkipIfQuoteExists As Boolean = True,
                                       Optional ByVal strRetOnError As String = "$ERROR$") As String

        If String.IsNullOrEmpty(strQuoteChar) Then
            Return strObjName
        End If

        ' A single quote character is doubled, so "'" quotes as 'x'. Other odd lengths are
        ' rejected below.
        If strQuoteChar.Length = 1 Then
            strQuoteChar += strQuoteChar
        End If

        If strQuoteChar.Length Mod 2 <> 0 Then
            Return strRetOnError
        End If

        ' The quote string is cut into two equal halves: "[]" gives "[" and "]", and "<<>>" gives
        ' "<<" and ">>".
        Dim strQCLeft As String = strQuoteChar.Substring(0, CInt(strQuoteChar.Length / 2))
        Dim strQCRight As String = strQuoteChar.Substring(CInt(strQuoteChar.Length / 2))

        ' With the skip option, a name already wrapped in both halves is not quoted twice.
        ' QuoteString("T") gives "[T]", and QuoteString("[T]") gives "[T]".
        If blnSkipIfQuoteExists AndAlso strObjName.StartsWith(strQCLeft) AndAlso strObjName.EndsWith(strQCRight) Then
            Return strObjName    ' nothing to do;
        End If

        Return strQCLeft + strObjName + strQCRight
    End Function

    Public Function QuoteStringCOM(ByVal strObjName As String,
                                   Optional ByVal strQuoteChar As String = "[]") As String

        Return QuoteString(strObjName, strQuoteChar, True, "$ERROR$")
    End Function

    ''' <summary>
    ''' Unquote string
    ''' </summary>
    ''' <param name="strObjName">Object name to be unquoted</param>
    ''' <param name="strQuoteChar">Quote char(s) (length required: 2*x) (default: [])</param>
    ''' <param name="strRetOnError">Return string on error (default: $ERROR$</param>
    ''' <returns>Unquoted string</returns>
    ''' <remarks></remarks>
    Public Shared Function UnQuoteString(ByVal strObjName As String,
                                         Optional ByVal strQuoteChar As String = "[]",
                                         Optional ByVal strRetOnError As String = "$ERROR$") As String

        If String.IsNullOrEmpty(strQuoteChar) Then
            Return strObjName
        End If

        ' Unlike QuoteString, a single quote character is not doubled here, so a one-character
        ' quote string returns strRetOnError.
        If strQuoteChar.Length Mod 2 <> 0 Then
            Return strRetOnError
        End If

        Dim strQCLeft As String = strQuoteChar.Substring(0, CInt(strQuoteChar.Length / 2))
        Dim strQCRight As String = strQuoteChar.Substring(CInt(strQuoteChar.Length / 2))

        ' Both halves must be present. A value with only one of them is returned unchanged.
        If strObjName.StartsWith(strQCLeft) AndAlso strObjName.EndsWith(strQCRight) Then
            Dim strRet As String = strObjName.Substring(strQCLeft.Length)
            strRet = strRet.Substring(0, strRet.Length - strQCRight.Length)
            Return strRet
        Else
            Return strObjName
        End If

    End Function

    Public Function UnQuoteStringCOM(ByVal strObjName As String,
                                     Optional ByVal strQuoteChar As String = "[]",
                                     Optional ByVal strRetOnError As String = "$ERROR$") As String

        Return UnQuoteString(strObjName, strQuoteChar, strRetOnError)

    End Function

    ''' <summary>
    ''' Join strings to return only if none in the list is Nothing
    ''' </summary>
    ''' <param name="strValue">List of string values</param>
    ''' <returns>Joined string or nothing</returns>
    ''' <remarks></remarks>
    Public Shared Function ConcatIfNoneNothing(ByVal ParamArray strValue As String()) As String

        If strValue Is Nothing Then
            Return Nothing
        End If

        ' An empty argument list is treated like a Nothing element.
        If strValue.Length < 1 Then
            Return Nothing
        End If

        Dim strT As String
        For Each strT In strValue
            If strT Is Nothing Then
                Return Nothing
            End If
        Next

        Return Join(strValue, "")

    End Function

    ''' <summary>
    ''' Join strings to return with string to insert to return only if none string is Nothing
    ''' </summary>
    ''' <param name="strValueArr">List of string values</param>
    ''' <param name="strConcatDelimiter">String to insert (optional, default: empty string)</param>
    ''' <param name="strRetIfOneNothing">String to return if one string is Nothing</param>
    ''' <param name="blnNullStringAsNothing">Work on the assumptions that null strings are Nothing</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConcatIfNoneNothing(ByVal strValueArr() As String,
                                               ByVal strConcatDelimiter As String,
                                               Optional ByVal strRetIfOneNothing As String = "",
                                               Optional ByVal blnNullStringAsNothing As Boolean = True) As String
        If strValueArr Is Nothing Then
            Return strRetIfOneNothing
        End If

        If strValueArr.Length < 1 Then
            Return strRetIfOneNothing
        End If

        For Each strT As String In strValueArr
            If strT Is Nothing Then
                Return strRetIfOneNothing
            End If

            ' By default an empty string counts as Nothing, so any empty element also gives
            ' strRetIfOneNothing.
            If blnNullStringAsNothing AndAlso strT.Length = 0 Then
                Return strRetIfOneNothing
            End If
        Next

        Return Join(strValueArr, strConcatDelimiter)

    End Function

    ''' <summary>
    ''' Appends a string to a string. Seperator string inseted only if first string is not empty
    ''' </summary>
    ''' <param name="strExist">Existing string</param>
    ''' <param name="strToAppend">String to append</param>
    ''' <param name="strLineSep">Seperator string (default: vbCrLf)</param>
    ''' <returns>String</returns>
    Public Function AppendString(ByRef strExist As String, ByRef strToAppend As String,
                                 Optional ByRef strLineSep As String = vbCrLf) As String

        ' No separator is put before the first entry. An empty strToAppend still adds the
        ' separator.
        If String.IsNullOrEmpty(strExist) Then
            Return strToAppend
        End If

        Return strExist + strLineSep + strToAppend
    End Function

    ''' <summary>
    ''' replace umlaut chars with specials (e.g. "ÖÄÜ" by "OEAEUE"
    ''' </summary>
    ''' <param name="strText">string to be analysed</param>
    ''' <returns>changed string</returns>
    ''' <remarks></remarks>
    Public Shared Function ReplaceUmlaut(strText As String) As String

        Dim i As Integer

        ' Whitespace-only text is returned unchanged. Nothing throws here, because Trim is called
        ' on it.
        If String.IsNullOrEmpty(strText.Trim) Then
            Return strText
        End If

        Dim lstUml As String() = New String() {"ÄAE", "ÖOE", "ÜUE", "äae", "öoe", "üue", "ßss"}
        For Each strUml As String In lstUml
            ' Ordinal search, so only these exact code points are replaced. A decomposed umlaut
            ' (base letter plus combining mark) is left as it is.
            i = strText.IndexOf(strUml.Substring(0, 1), StringComparison.Ordinal)
            While i >= 0
                ' Each replacement makes the text one character longer. The search restarts at i +
                ' 1, the second inserted character, which is plain ASCII and cannot match again.
                ' "Straße" becomes "Strasse" and "Müller" becomes "Mueller".
                strText = strText.Substring(0, i) + strUml.Substring(1) + strText.Substring(i + 1)
                i = strText.IndexOf(strUml.Substring(0, 1), i + 1, StringComparison.Ordinal)
            End While
        Next

        Return strText

    End Function

    ''' <summary>
    ''' Check if a char is a whit space char
    ''' </summary>
    ''' <param name="strStringToCheck">String to check</param>
    ''' <param name="intCharIdxToCheck">Char index to check (>= 0), optional, default: 0</param>
    ''' <returns>Bool result</returns>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Function IsWhitSpaceCOM(ByVal strStringToCheck As String, Optional ByVal intCharIdxToCheck As Integer = 0) As Boolean

        If String.IsNullOrEmpty(strStringToCheck) Then
            Return False
        End If

        ' An index past the end gives False, while a negative index still throws.
        If intCharIdxToCheck > strStringToCheck.Length - 1 Then
            Return False
        End If

        Return Char.IsWhiteSpace(strStringToCheck, intCharIdxToCheck)

    End Function

    Public Function CondenseWhiteSpace(ByVal strIn As String,
                                       Optional ByVal strCondensedReplace As String = " ") As String

        ' An empty separator array splits on every whitespace character. RemoveEmptyEntries merges
        ' runs and drops leading and trailing whitespace, so " a \t b " becomes "a b" and
        ' whitespace-only input becomes "".
        Dim parts = strIn.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
        Return String.Join(strCondensedReplace, parts)

    End Function

    ''' <summary>
    ''' Replaces all white space chars
    ''' </summary>
    ''' <param name="strIn">Input string</param>
    ''' <param name="strReplaceBy">String to insert instead of white space chars</param>
    ''' <returns>Resultstring</returns>
    Public Function ReplaceWhiteSpaceChars(ByVal strIn As String,
                                           ByVal strReplaceBy As String) As String


        Dim sb As New System.Text.StringBuilder(strIn.Length)

        ' ====================================================================================================
        For Each chr As Char In strIn.ToCharArray
            ' Each whitespace character is replaced on its own, so a run of three spaces gives
            ' three copies of strReplaceBy.
            If Char.IsWhiteSpace(chr) Then
                sb.Append(strReplaceBy)
            Else
                sb.Append(chr)
            End If
        Next chr

        ' ====================================================================================================
        Return sb.ToString

    End Function

    Public Function SplitOnWhiteSpace(ByVal strStrToSplit As String,
                                      Optional ByVal blnRemoveEmptyEntries As Boolean = True) As String()

        Return strStrToSplit.Split(New Char() {}, If(blnRemoveEmptyEntries, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None))

    End Function

    Public Function SplitOnCharList(ByVal strStrToSplit As String,
                                    ByVal strSplitCharList As String,
                                    Optional ByVal blnRemoveEmptyEntries As Boolean = True) As String()

        ' Every character of strSplitCharList is a separate separator, not a sequence.
        Return strStrToSplit.Split(strSplitCharList.ToCharArray, If(blnRemoveEmptyEntries, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None))

    End Function

    Public Function UrlEncodeStringUTF8(ByVal s As String) As String

        ' UrlEncode encodes a space as "+" and other reserved characters as UTF-8 percent codes.
        ' "a b&c" becomes "a+b%26c".
        Return HttpUtility.UrlEncode(s, Encoding.UTF8)

    End Function

    ''' <summary>
    ''' Returns a score from 0.0 to 1.0. Nothing or an empty string on either side scores 0.0, even
    ''' when both are empty. Equal strings score 1.0 before any distance is computed.
    ''' </summary>
    Public Function CalculateSimilarity(ByVal source As String, ByVal target As String) As Double
        ' Step 1.1 - check if any parameter is null
        If (source Is Nothing) OrElse (target Is Nothing) Then Return 0.0

        ' Step 1.2 - check if any is an empty string
        If (source.Length = 0) OrElse (target.Length = 0) Then Return 0.0

        ' Step 1.3 - check if both are identical
        If source = target Then Return 1.0

        ' Step 2 - Calculate distance
        Dim levDistance = ComputeLevenshteinDistance(source, target)

        ' Step 3 - Calculate P
        Dim p = 1.0 - (CDbl(levDistance) / Math.Max(source.Length, target.Length))

        ' p = 1 - distance / longer length. "kitten" vs "sitting" has distance 3 and longer length
        ' 7, giving about 0.571.
        Return p
    End Function

    Private Function ComputeLevenshteinDistance(ByVal source As String, ByVal target As String) As Integer
        ' Step 1.1 - check if any parameter is null
        If (source Is Nothing) OrElse (target Is Nothing) Then Return 0

        ' Step 1.2 - check if any is an empty string
        If (source.Length = 0) OrElse (target.Length = 0) Then Return 0

        ' Step 1.3 - check if both are identical
        If source = target Then Return source.Length

        Dim sourceLen As Integer = source.Length
        Dim targetLen As Integer = target.Length

        ' Step 2.1 - the source is empty - so the distance is equals to the target's length
        If (sourceLen = 0) Then Return targetLen

        ' Step 2.2 - the target is empty - the distance is equals to the source's length
        If (targetLen = 0) Then Return sourceLen

        ' Step 2.3 - define and initialize distance matrix
        Dim distance(sourceLen, targetLen) As Integer

        ' The matrix above has upper bounds sourceLen and targetLen, so row and column 0 hold the
        ' empty-prefix costs. Every index loop runs up to the full length inclusive.
        Dim index1 As Integer = 0
        Dim index2 As Integer = 0

        ' Step 3 - Pre Algorithmus
        While index1 <= sourceLen
            ' Arguments are evaluated left to right. The increment returns k+1, then index1 - 1
            ' reads k, so the minimum stores k. The first column becomes 0, 1, 2, … sourceLen, the
            ' cost of deleting every source character. The Interlocked call only serves as an
            ' increment that returns the new value.
            distance(index1, 0) = Math.Min(Threading.Interlocked.Increment(index1), index1 - 1)
        End While

        While index2 <= targetLen
            ' Same trick for the first row: distance(0, k) = k, the cost of inserting k target
            ' characters.
            distance(0, index2) = Math.Min(Threading.Interlocked.Increment(index2), index2 - 1)
        End While

        ' Step 4 - Algorithmus
        For i = 1 To sourceLen
            For j = 1 To targetLen
                Dim cost = If((target(j - 1) = source(i - 1)), 0, 1)
                ' Each cell is the cheapest of deleting a source character, inserting a target
                ' character, or substituting (free when the characters match). Cells are filled
                ' row by row, so the three cells read here are already final.
                distance(i, j) = Math.Min(Math.Min(distance(i - 1, j) + 1, distance(i, j - 1) + 1), distance(i - 1, j - 1) + cost)
            Next
        Next

        ' The bottom-right cell is the edit distance of the full strings. For "kitten" and
        ' "sitting" it is 3.
        Return distance(sourceLen, targetLen)
    End Function

End Class
