Public Class clsPZN
    Public Const conPZNLen = 8

    Public Shared Function FormatPZN(ByVal intPZN As Integer) As String
        ' Pads to eight digits with leading zeros, so 1234562 gives "01234562". Longer values are
        ' not cut.
        Return intPZN.ToString(StrDup(conPZNLen, "0"c))
    End Function
    ''' <summary>
    ''' liefert True oder False unter Bezugnahme auf die letzte Ziffer und gibt den Wert in intRet_PZN zurück. 
    ''' <br>Es handelt sich um eine Prüfung nach Modulo 11.</br>
    ''' </summary>
    ''' <param name="strInp">Der zu prüfende String.</param>
    ''' <param name="intRet_PZN">Die ermittelte PZN.</param>
    ''' <returns>True oder False.</returns>
    Public Shared Function IsPZN(ByVal strInp As String, Optional ByRef intRet_PZN As Integer = 0) As Boolean
        'es handelt sich um eine Prüfung nach Modulo 11
        'Verschiedene Hersteller und Vertriebswege rechnen der PZN führende Nullen vor, ebenso die Abkürzung "PZN".
        'Geprüft werden nur Eingaben, die auf mind. 3 Ziffern enden; führende Nicht-Ziffern werden entfernt.
        If String.IsNullOrEmpty(strInp) Then
            Return False
        End If
        Dim strWork = strInp.Trim()
        ' After trimming, at most twelve characters are accepted.
        If strWork.Length > conPZNLen + 4 Then
            'Denk dran: es gibt den EAN und der unterscheidet sich um 4 Stellen von der PZN!
            Return False
        End If
        If Not strWork Like "*[0-9][0-9][0-9]" Then
            Return False
        End If
        ' This loop ends because the previous check guarantees at least one digit.
        While Not strWork Like "[0-9]*"
            strWork = strWork.Substring(1)
        End While
        ' A PZN has at most eight significant digits; longer numbers would overflow Int32.Parse.
        If Not IsNumeric(strWork) OrElse strWork.TrimStart("0"c).Length > conPZNLen Then
            Return False
        End If
        ' Zero is rejected here because "00000000" would pass the check digit test with a sum of
        ' 0.
        If Int32.Parse(strWork).Equals(0) Then
            Return False
        End If
        If PZNCheckDigitIsOK(Int32.Parse(strWork)) Then
            intRet_PZN = Int32.Parse(strWork)
            Return True
        Else
            ' Only a failed check resets intRet_PZN to 0. The earlier returns leave it as it was
            ' passed in.
            intRet_PZN = 0
            Return False
        End If
    End Function
    ''' <summary>
    ''' [EINGABE] Prüft den letzten Wert in einer PZN. Wenn dieser OK ist, gibt die Funktion True zurück, sonst False.
    ''' </summary>
    ''' <param name="intPZN">Die PZN als Integerwert.</param>
    ''' <returns>True oder False.</returns>
    Public Shared Function PZNCheckDigitIsOK(ByVal intPZN As Integer) As Boolean
        'Die Prüfziffernberechnung erfolgt nach dem Modulo-11-Verfahren, 
        'Dabei sind die einzelnen Ziffern der Pharmazentralnummer mit unterschiedlichen Faktoren (1-7) zu gewichten (multiplizieren). 
        'Die Produkte werden addiert. Die Summe wird durch 11 geteilt. Die Prüfziffer ist der ganzzahlige Rest dieser Division 
        'und entspricht der letzten Ziffer der Pharmazentralnummer.
        Dim intSum, k As Integer
        ' Formatting to eight digits lines up the weights 1 to 7 with the first seven positions.
        ' For "01234562": 0*1+1*2+2*3+3*4+4*5+5*6+6*7 = 112, and 112 mod 11 = 2, which matches the
        ' last digit.
        Dim strPZN As String = FormatPZN(intPZN)
        For k = 1 To 7
            ' Mid is 1-based, so k is both the position and the weight.
            intSum += Convert.ToInt32(Mid(strPZN, k, 1)) * k
        Next
        ' A remainder of 10 can never equal the single last digit, so such numbers always fail.
        If intSum Mod 11 = Convert.ToInt32(strPZN.Substring(strPZN.Length - 1)) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Liefert den Integer-Wert der PZN. Der Übergabeparameter kann beliebig aufgebaut sein, es werden nur die Ziffern übernommen.
    ''' </summary>
    ''' <param name="strInp">Der Eingabetext.</param>
    ''' <returns>Der getrimmte Wert als Integer oder Nothing.</returns>
    Public Shared Function TrimPZNToNumber(ByVal strInp As String) As Integer
        Dim intWork As Integer = 0
        Dim strRet As String = ""
        ' Returning Nothing from an Integer function gives 0, so empty input and input without
        ' digits both yield 0.
        If String.IsNullOrEmpty(strInp) Then Return Nothing
        Dim chrlist As Char() = strInp.ToCharArray
        For Each chrItem As Char In chrlist
            If Char.IsNumber(chrItem) Then
                strRet &= chrItem.ToString
            End If
        Next
        If Not String.IsNullOrEmpty(strRet) AndAlso Int32.TryParse(strRet, intWork) Then
            ' All digits are joined regardless of separators, so "PZN 0123-4562" gives 1234562.
            Return intWork
        Else
            Return Nothing
        End If
    End Function
End Class
