Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System
Imports System.Text.RegularExpressions

<ComClass(clsPWD.ClassId, clsPWD.InterfaceId, clsPWD.EventsId), ComVisible(True)>
Public Class clsPWD

#Region "COM GUIDs"
    Public Const ClassId As String = "68A9BA25-E2FE-46C5-89CE-D28CF6DEB3B5"
    Public Const InterfaceId As String = "12EFBC48-AC58-42C5-9D6A-0C18DAE3B749"
    Public Const EventsId As String = "CE7AA7DD-C997-47B7-B92C-94D6599EB20C"
#End Region

    ''' <summary>
    ''' Check whether the input string agrees with the rules represented in the rules string rules like .net Regex. Separator ';' option(+Count-MinAnz)
    ''' </summary>
    ''' <paramName="strPwd2Check">can be Pwd</param>
    ''' <paramName="strRuleExpr">can be Pwd Rule where(Sep by ';') Ln:MinCnt | Nn:MinCnt | {Aa:MinCnt | AAa:MinCnt} | Sn:MinCnt</param>
    ''' <paramName="strRetInfoMsg">return which Rule is violated and more Info</param>
    ''' <paramName="intRetViolationCnt">>Anzahl der Rules die verletzt(Violated) wurden</param>
    ''' <returns>Anzahl Violation, Wenn intRetViolationCnt=0 then "input string" agrees with the rules</returns>
    ''' <remarks>Rules-Bedeutung: Lx=MinLength/Nx=Min.No./Ax|AAx=Min.Alp.Sign/Sx=Min.Spez.</remarks>
    <ComVisible(False)>
    Public Shared Function CheckPasswordCompexityRule(ByVal strPwd2Check As String, ByVal strRuleExpr As String, Optional ByRef strRetInfoMsg As String = "", Optional ByRef intRetViolationCnt As Integer = 0) As Boolean
        Try

            Dim strPattern As String
            Dim rm As MatchCollection = Nothing
            Dim MinimumLength, MinimumNumberOfDigits, MinimumNumberOfUppercaseCharacters, MinimumNumberOfNonAlphanumCharacters As Integer
            Dim MinimumNumberOfLowercaseCharacters As Boolean = False

            strRetInfoMsg = ""  'No Violation
            intRetViolationCnt = 0  'No Violation

            Dim intBuf As Integer
            Dim strRules() As String = strRuleExpr.Split(";"c)
            For Each itm As String In strRules
                Select Case itm.Split(":"c)(0).ToUpper 'Länge / Nummern / Alpha: / SpezialZeichen
                    Case "L"
                        MinimumLength = Integer.Parse(itm.Split(":"c)(1))
                    Case "N"
                        MinimumNumberOfDigits = Integer.Parse(itm.Split(":"c)(1))
                    Case "A", "AA"
                        MinimumNumberOfUppercaseCharacters = Integer.Parse(itm.Split(":"c)(1))
                        MinimumNumberOfLowercaseCharacters = itm.Split(":"c)(0).ToUpper.Equals("AA")
                    Case "S"
                        MinimumNumberOfNonAlphanumCharacters = Integer.Parse(itm.Split(":"c)(1))
                End Select
            Next

            ' Kontrolle: Mindestens Länge.
            intBuf = strPwd2Check.Length
            If intBuf < MinimumLength Then
                strRetInfoMsg = strRetInfoMsg & "Minimum Länge:" & MinimumLength.ToString & vbCrLf
                intRetViolationCnt += 1
            End If


            ' Kontrolle: Mindestanzahl Ziffern. [0-9]
            strPattern = "(\d)"
            rm = System.Text.RegularExpressions.Regex.Matches(strPwd2Check, strPattern)
            If rm.Count < MinimumNumberOfDigits Then
                strRetInfoMsg = strRetInfoMsg & "Minimum " & MinimumNumberOfDigits.ToString & " Ziffern [0-9]" & vbCrLf
                intRetViolationCnt += 1
            End If


            ' Kontrolle: Mindestanzahl Buchstaben.
            strPattern = "([a-zA-Z])"
            rm = System.Text.RegularExpressions.Regex.Matches(strPwd2Check, strPattern)
            If rm.Count < MinimumNumberOfUppercaseCharacters Then
                strRetInfoMsg = strRetInfoMsg & "Minimum " & MinimumNumberOfUppercaseCharacters.ToString & " alphanumerische Zeichen [a-z A-Z]" & vbCrLf
                intRetViolationCnt += 1
            End If

            If MinimumNumberOfLowercaseCharacters Then
                ' Kontrolle: Mindestanzahl Buchstaben a-z.
                strPattern = "([a-z])"
                rm = System.Text.RegularExpressions.Regex.Matches(strPwd2Check, strPattern)
                If rm.Count < 1 Then
                    strRetInfoMsg = strRetInfoMsg & "Minimum 1 ""kleine"" alphanumerische Zeichen [a-z]" & vbCrLf
                    intRetViolationCnt += 1
                End If

                ' Kontrolle: Mindestanzahl Buchstaben A-Z.
                strPattern = "([A-Z])"
                rm = System.Text.RegularExpressions.Regex.Matches(strPwd2Check, strPattern)
                If rm.Count < 1 Then
                    strRetInfoMsg = strRetInfoMsg & "Minimum 1 ""GROSSE"" alphanumerische Zeichen [A-Z]" & vbCrLf
                    intRetViolationCnt += 1
                End If

            End If

            ' Kontrolle: Mindestanzahl Sonderzeichen [^a-z^A-Z]
            strPattern = "(\W)"
            rm = System.Text.RegularExpressions.Regex.Matches(strPwd2Check, strPattern)
            If rm.Count < MinimumNumberOfNonAlphanumCharacters Then
                strRetInfoMsg = strRetInfoMsg & "Minimum " & MinimumNumberOfNonAlphanumCharacters.ToString & " NICHT-Alphanumerische Zeichen (z.b.: # + ! $ ~ .)" & vbCrLf
                intRetViolationCnt += 1
            End If


            ' Kontrolle: Keinen Whitespace am anfang und ende
            strPattern = "(^\s+.*|.*\s+$)"
            rm = System.Text.RegularExpressions.Regex.Matches(strPwd2Check, strPattern) 'returns count 0 or occurrence count
            If rm.Count > 0 Then
                strRetInfoMsg = strRetInfoMsg & "Keine ""Whitespace""-Zeichen am Anfang und Ende (z.b. Leerzeichen, TAB)" & vbCrLf
                intRetViolationCnt += 1
            End If

            strRetInfoMsg = strRetInfoMsg.TrimEnd
            If strRetInfoMsg.Length > 0 Then
                strRetInfoMsg &= vbCrLf & "(" & strRuleExpr & ")"  ' das abschliessende vbCrLF als Trenner
            End If

            Return (intRetViolationCnt = 0)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.DisplayMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Check whether the input string agrees with the rules represented in the rules string rules like .net Regex. Separator ';' option
    ''' </summary>
    ''' <paramName="strPwd2Check">can be Pwd</param>
    ''' <paramName="strRuleExpr">can be Pwd Rule where(Sep by ';') Ln:MinCnt | Nn:MinCnt | {Aa:MinCnt | AAa:MinCnt} | Sn:MinCnt</param>
    ''' <paramName="strRetInfoMsg">return which Rule is violated and more Info</param>
    ''' <paramName="intRetViolationCnt">>Anzahl der Rules die verletzt(Violated) wurden</param>
    ''' <returns>Anzahl Violation, Wenn intRetViolationCnt=0 then "input string" agrees with the rules</returns>
    ''' <remarks>Rules-Bedeutung: Lx=MinLength/Nx=Min.No./Ax|AAx=Min.Alp.Sign/Sx=Min.Spez.</remarks>
    <ComVisible(True)>
    Public Function CheckPasswordCompexityRuleCOM(ByVal strPwd2Check As String, ByVal strRuleExpr As String,
                                               Optional ByRef strRetInfoMsg As String = "",
                                               Optional ByRef intRetViolationCnt As Integer = 0) As Boolean

        Return CheckPasswordCompexityRule(strPwd2Check, strRuleExpr, strRetInfoMsg, intRetViolationCnt)

    End Function

    ''' <summary>
    ''' Create a random Password or other string with the predefined or own CharList. check the strCharList parameter
    ''' </summary>
    ''' <paramName="intLen">Min.or specified Password Length </paramName>
    ''' <paramName="intRndSeedSleep_ms">For Iteration Over Random Call the Seed Value '(Default) 1ms, '0ms NOT (or if copy password List to a SecureString ONLY 0), '10ms More Random but Slower</paramName>
    ''' <paramName="strCharList">vulgo the psw complexity RULE; Default Chars for PWD Generation: A-Z a-z 0-9 and special characters : - + % & $ ~ # < > ( ) ! §; split and returnString with '| ' or '~' or ';', or the ','-Sep.String 'ASCII-Values 48-57,65-90,97-122' could be used to create Chars from the numbers </paramName>
    ''' <returns>thr created Random PassWord out of strCharList</returns>
    ''' <remarks>bei intRndSeedSleep_ms=0ms KEIN Sleep damit Dupl.Char Pwd nur mit 0ms in ein SecureString kopieren, sonst mache(Corrupt) Pwd > 1 Zeichen falsch</remarks>
    Public Function CreateRandomPassword(ByVal intLen As Integer,
        Optional ByVal strCharList As String = "2,3,4,5,6,7,8,9,A,B,C,D,E,F,G,H,J,K,L,M,N,P,Q,R,S,T,U,V,W,X,Y,Z,a,b,c,d,e,f,g,h,i,j,k,m,n,o,p,q,r,s,t,u,v,w,x,y,z,-,+,%,&,$,~,#,<,>,(,),!,§",
        Optional ByVal intRndSeedSleep_ms As Integer = 1) As String

        Dim strBuf As String = clsRandom.CreateRandomCode(intLen, 1, "", strCharList, False, intRndSeedSleep_ms)
        Return strBuf

    End Function

    ''' <summary>
    ''' Checks, if the plaintext built string matches(is equal) to the prompted pwd String.
    ''' </summary>
    ''' <param name="strPwdInput">The plaintext built string to match.</param>
    ''' <param name="strPwdToMatch">The prompted pwd String</param>
    ''' <returns>True if the plaintext is equal / False if not.</returns>
    Public Function CheckPwdMatches(ByVal strPwdInput As String, ByVal strPwdToMatch As String) As Boolean

        If (strPwdInput.Equals(strPwdToMatch, StringComparison.Ordinal)) Then
            Return True
        End If
        Return False

    End Function

    Public Function CheckPwdMatchesMD5(ByVal strPwdInput As String, ByVal strMD5HashToMatch As String) As Boolean

        Dim strMD5Hash As String = clsMD5.GetStringMD5Hash(strPwdInput, "utf-8", "lower", 0, "-")
        If (String.Equals(strMD5Hash, strMD5HashToMatch.Replace("-", ""), StringComparison.OrdinalIgnoreCase)) Then
            Return True
        End If
        Return False

    End Function

End Class
