' Exposes regular-expression helpers to COM clients through the _clsRegEx interface, each a
' stateless wrapper over System.Text.RegularExpressions. Most methods catch any exception and
' return a caller-chosen error value, defaulting to "$ERROR$" or -1, while
' SplitOnCharNotBetweenChars lets exceptions through. Two methods build lookahead patterns that
' accept a match only when the rest of the string is balanced in quote or bracket characters, so
' matches inside such sections are left alone.
Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions

Imports System.Runtime.InteropServices
''' <summary>
''' With ClassInterfaceType.None, COM sees only the members of _clsRegEx, addressed by their DispId
''' numbers.
''' </summary>
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
Public Class clsRegEx
    Implements _clsRegEx
    <ComVisible(True)>
    Public Function Replace(strInput As String, strPattern As String, strReplacement As String, Optional strRetOnError As String = "$ERROR$") As String Implements _clsRegEx.Replace
        Dim strRet As String
        Try
            strRet = Text.RegularExpressions.Regex.Replace(strInput, strPattern, strReplacement)
        Catch ex As Exception
            ' An invalid pattern or a null argument ends here and returns strRetOnError.
            strRet = strRetOnError
        End Try
        Return strRet
    End Function
    <ComVisible(True)>
    Public Function RemoveAllNonNumericsToIntNoList(strInput As String, Optional strFinalListSepChar As String = ",", Optional strRetOnError As String = "$ERROR$") As String Implements _clsRegEx.RemoveAllNonNumericsToIntNoList
        Dim strRet As String
        Dim strRet_withoutDoubles As String
        Dim strDoubleSepChar As String
        Try
            ' Every non-digit becomes the separator, and runs are then collapsed. For example, "
            ' 12ab3  4" trims to "12ab3  4", becomes "12,,3,,4" and ends as "12,3,4". A leading or
            ' trailing non-digit still leaves one separator at that end.
            strRet = Text.RegularExpressions.Regex.Replace(strInput.Trim, "[^\d]", strFinalListSepChar)
            strDoubleSepChar = strFinalListSepChar & strFinalListSepChar
            ' An empty separator makes Contains true and String.Replace throw, so the caller gets
            ' strRetOnError.
            Do While strRet.Contains(strDoubleSepChar)
                strRet = strRet.Replace(strDoubleSepChar, strFinalListSepChar)
            Loop
            strRet_withoutDoubles = strRet
        Catch ex As Exception
            strRet_withoutDoubles = strRetOnError
        End Try
        Return strRet_withoutDoubles
    End Function
    <ComVisible(True)>
    Public Function Match(strInput As String, strPattern As String, Optional intMatchIdxToReturn As Integer = 0, Optional intRegExOption As Integer = 0, Optional ByRef strRet_MatchValue As String = "", Optional ByRef intRet_MatchStartIdx As Integer = 0, Optional ByRef intRet_MatchLen As Integer = 0, Optional strRetOnError As Integer = -1) As Integer Implements _clsRegEx.Match
        Dim intRet As Integer
        Dim cll As MatchCollection
        Dim mch As Text.RegularExpressions.Match
        Dim intC As Integer
        Try
            cll = Text.RegularExpressions.Regex.Matches(strInput, strPattern, CType(intRegExOption, RegexOptions))
            intC = cll.Count()
            ' intMatchIdxToReturn is zero-based. For example, "a1b22" with pattern "\d+" and index
            ' 1 gives count 2, start 3, length 2 and value "22".
            If cll.Count() >= intMatchIdxToReturn + 1 Then
                mch = cll.Item(intMatchIdxToReturn)
                intRet_MatchStartIdx = mch.Index
                intRet_MatchLen = mch.Length
                strRet_MatchValue = mch.Value
            Else
                ' Too few matches is not an error: the count is still returned, with start -1 and
                ' an empty value.
                intRet_MatchStartIdx = -1
                intRet_MatchLen = 0
                strRet_MatchValue = ""
            End If

            intRet = intC
        Catch ex As Exception
            intRet = strRetOnError
        End Try
        Return intRet
    End Function
    <ComVisible(True)>
    Public Function ReplaceStringPartNotBetweenChr(strSrc As String, strToFindAndReplace As String, strReplaceBy As String, Optional strBetweenChr As String = "'", Optional strRetOnError As String = "$ERROR$") As String Implements _clsRegEx.ReplaceStringPartNotBetweenChr
        Dim strRet As String
        Try
            Dim strPattern As String = ""
            ' The lookahead accepts a match only if an even number of strBetweenChr follow it, so
            ' the match lies outside quoted parts. With "'", replacing "a" by "b" turns "a 'a' a"
            ' into "b 'a' b". Both strings enter the pattern unescaped, so regex metacharacters in
            ' them act as syntax.
            strPattern = strToFindAndReplace & "(?=(?:(?:[^" & strBetweenChr & "]*" & strBetweenChr & "){2})*[^" & strBetweenChr & "]*$)"
            Dim rgx As New Regex(strPattern)
            strRet = rgx.Replace(strSrc, strReplaceBy)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMsgBox, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            strRet = strRetOnError
        End Try
        Return strRet
    End Function


    Public Function SplitOnCharNotBetweenChars(strSrc As String, strSplitChar As String, strCharNotBetweenLeft As String, strCharNotBetweenRight As String) As String() Implements _clsRegEx.SplitOnCharNotBetweenChars
        Dim strRet() As String
        Dim strPattern As String = ""
        ' The bracket characters get a backslash prefix, but strSplitChar does not. A split is
        ' allowed only when the remainder is complete left-right pairs followed by text without a
        ' right character. So "a,(b,c),d" split on "," with "(" and ")" gives "a", "(b,c)" and
        ' "d".
        strPattern = strSplitChar & "(?=(?:[^\" & strCharNotBetweenLeft &
                        "]*\" & strCharNotBetweenLeft &
                        "[^\" & strCharNotBetweenLeft &
                        "]*\" & strCharNotBetweenRight &
                        ")*[^\" & strCharNotBetweenRight & "]*$)"
        Dim rgx As New Regex(strPattern)
        strRet = rgx.Split(strSrc)
        Return strRet
    End Function
    ''' <summary>
    ''' Split conventional German Text from String Into array of Words.
    ''' Whitespaces are usually removed.
    ''' </summary>
    ''' <param name="strSrc">String to be Split into words</param>
    ''' <returns>String array of the words in strSrc</returns>
    ''' <remarks></remarks>
    <ComVisible(True)>
    Public Function GetWords(strSrc As String) As String() Implements _clsRegEx.GetWords
        If String.IsNullOrEmpty(strSrc) Then
            Return New String() {}
        Else

            ' Leading or trailing whitespace yields an empty first or last element, so " a b"
            ' gives "", "a" and "b".
            Return Regex.Split(strSrc, "\s+")
        End If
    End Function

    <ComVisible(True)>
    Public Interface _clsRegEx
        <DispId(1)>
        <ComVisible(True)>
        Function Replace(strInput As String, strPattern As String, strReplacement As String, Optional strRetOnError As String = "$ERROR$") As String
        <DispId(2)>
        <ComVisible(True)>
        Function RemoveAllNonNumericsToIntNoList(strInput As String, Optional strFinalListSepChar As String = ",", Optional strRetOnError As String = "$ERROR$") As String
        <DispId(3)>
        <ComVisible(True)>
        Function Match(strInput As String, strPattern As String, Optional intMatchIdxToReturn As Integer = 0, Optional intRegExOption As Integer = 0, Optional ByRef strRet_MatchValue As String = "", Optional ByRef intRet_MatchStartIdx As Integer = 0, Optional ByRef intRet_MatchLen As Integer = 0, Optional strRetOnError As Integer = -1) As Integer
        <DispId(4)>
        <ComVisible(True)>
        Function ReplaceStringPartNotBetweenChr(strSrc As String, strToFindAndReplace As String, strReplaceBy As String, Optional strBetweenChr As String = "'", Optional strRetOnError As String = "$ERROR$") As String
        <DispId(5)>
        Function SplitOnCharNotBetweenChars(strSrc As String, strSplitChar As String, strCharNotBetweenLeft As String, strCharNotBetweenRight As String) As String()
        <DispId(6)>
        <ComVisible(True)>
        Function GetWords(strSrc As String) As String()
    End Interface
End Class
