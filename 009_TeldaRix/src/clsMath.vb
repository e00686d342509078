Imports System.Globalization
Imports System.Runtime.InteropServices
<ComClass()> _
<ComVisible(True)> _
Public Class clsMath

#Region "COM-Stuff"
#Disable Warning IDE0044 ' Modifizierer "readonly" hinzufügen
#Disable Warning IDE0060 ' Ungenutzten Parameter entfernen
#Disable Warning IDE0051 ' Nicht verwendeten privaten Member entfernen

    ' A creatable COM class must have a Public Sub New()
    ' with no parameters, otherwise, the class will not be
    ' registered in the COM registry and cannot be created
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

#Enable Warning IDE0060 ' Ungenutzten Parameter entfernen
#Enable Warning IDE0051 ' Nicht verwendeten privaten Member entfernen

#End Region

#Region "API"
    ''' <summary>
    ''' Ergebnis der Prüfung, ob eine Zahl gerade oder ungerade ist.
    ''' </summary>
    ''' <remarks>1=ungerade, 2=gerade, 3=Null, -1=Fehler</remarks>
    Public Enum NumberIsEvenOrOddEnum
        IsOdd = 1
        IsEven = 2
        IsCero = 3
        IsError = -1
    End Enum

#End Region

    ''' <summary>
    ''' überprüft, ob eine übergebene Zahl(decNumVal) zwischen 2 anderen Zahlen(decBorder1, decBorder2) liegt (gemessen inklusive der Grenzen, es wird jedoch explizit angegeben, ob eine Zahl, die exakt einem Border-Value entspricht, als True oder False zu bewerten ist)
    ''' </summary>
    ''' <param name="decNumVal">der zu untersuchende Zahlenwert</param>
    ''' <param name="decBorder1">die erste Zahlenbegrenzung</param>
    ''' <param name="decBorder2">die zweite Zahlenbegrenzung</param>
    ''' <param name="blnEqualToBorderIsTrue">legt fest, ob eine Zahl, die exakt einem Border-Value entspricht, als True oder False zu bewerten ist</param>
    ''' <returns>True, falls betreffende Zahl im betrachteten Intervall liegt, sonst False. </returns>
    ''' <remarks>
    ''' erstellt am 21.01.2022
    ''' </remarks>
    Public Shared Function NumValIsBetween(decNumVal As Decimal, decBorder1 As Decimal, decBorder2 As Decimal, Optional blnEqualToBorderIsTrue As Boolean = True) As Boolean

        'entspricht Val(decNumVal) gleich einer der Begrenzungen, dann auch True RETURNEN, sonst die Werte vergleichen
        If (blnEqualToBorderIsTrue = True) Then

            ' Min and Max make the order of the borders irrelevant: value 5 with borders 10 and 1
            ' is True. With blnEqualToBorderIsTrue False and equal borders, no value qualifies.
            If decNumVal >= Math.Min(decBorder1, decBorder2) And decNumVal <= Math.Max(decBorder1, decBorder2) Then
                Return True
            Else
                Return False
            End If
        Else
            'entspricht Val(decNumVal) gleich einer der Begrenzungen, dann False RETURNEN, sonst die Werte vergleichen
            If decNumVal > Math.Min(decBorder1, decBorder2) And decNumVal < Math.Max(decBorder1, decBorder2) Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' überprüft, ob eine übergebene Zahl(intNumVal) zwischen 2 anderen Zahlen(intBorder1, intBorder2) liegt (gemessen inklusive der Grenzen, es wird jedoch explizit angegeben, ob eine Zahl, die exakt einem Border-Value entspricht, als True oder False zu bewerten ist)
    ''' </summary>
    ''' <param name="intNumVal">der zu untersuchende Zahlenwert</param>
    ''' <param name="intBorder1">die erste Zahlenbegrenzung</param>
    ''' <param name="intBorder2">die zweite Zahlenbegrenzung</param>
    ''' <param name="blnEqualToBorderIsTrue">legt fest, ob eine Zahl, die exakt einem Border-Value entspricht, als True oder False zu bewerten ist</param>
    ''' <returns>True, falls betreffende Zahl im betrachteten Intervall liegt, sonst False. </returns>
    ''' <remarks>
    ''' call: NumValIsBetween (intNumVal,intBorder1,intBorder2)
    ''' call: NumValIsBetween (intNumVal,intBorder1,intBorder2,blnEqualToBorderIsTrue:=False)
    ''' 01-'False wenn bei blnEqualToBorderIsTrue:=False und wenn intBorder1 oder intBorder2 = 4 aber intNumVal=4
    ''' 02-'False wenn bei blnEqualToBorderIsTrue:=False und wenn intBorder1 oder intBorder2 = 8 aber intNumVal=8</remarks>
    ''' erstellt am 05.01.2020
    Public Shared Function NumValIsBetween(intNumVal As Integer, intBorder1 As Integer, intBorder2 As Integer, Optional blnEqualToBorderIsTrue As Boolean = True) As Boolean

        'entspricht Val(intNumVal) gleich einer der Begrenzungen, dann auch True RETURNEN, sonst die Werte vergleichen
        If (blnEqualToBorderIsTrue = True) Then

            ' Follows the same rule as the Decimal overload, including border order and equal
            ' borders.
            If intNumVal >= Math.Min(intBorder1, intBorder2) And intNumVal <= Math.Max(intBorder1, intBorder2) Then
                Return True
            Else
                Return False
            End If
        Else
            'entspricht Val(intNumVal) gleich einer der Begrenzungen, dann False RETURNEN, sonst die Werte vergleichen
            If intNumVal > Math.Min(intBorder1, intBorder2) And intNumVal < Math.Max(intBorder1, intBorder2) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Überprüft, ob ein Wert ein Integer ist
    ''' </summary>
    ''' <param name="objNumVal">Ein Objekt, welches geprüft werden soll</param>
    ''' <returns>True bei Integer, sonst False. Wird Nothing übergeben, so wird False geliefert.</returns>
    ''' <remarks>Der Prüfungs-Test auf IsNumeric hält eine Zahl bereits, die als DoubleZahl gegeben ist, daher wird für den hier vorliegenden Prüfungsfall ein Integer-String-Test gemacht!</remarks>
    ''' erstellt am 06.02.2012, letzte Änderung am  06.02.2012
    Public Shared Function IsIntNumber(ByVal objNumVal As Object) As Boolean
        Try
            Dim lngTest As Long
            ' ToString is parsed by Long.TryParse in the current culture. 12, or a Double 3.0
            ' whose text is "3", passes; 3.5 or a value beyond the Long range fails. Nothing makes
            ' ToString throw, so the error is displayed and False is returned.
            Return Long.TryParse(objNumVal.ToString, lngTest)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gibt die Nachkommastellen einer Zahl zurück. Ist die Zahl also 3,555, dann wird 0,555 zurückgegeben
    ''' </summary>
    ''' <param name="objNumVal"></param>
    ''' <returns>der Double- Anteil (die Nichtganzzahl) </returns>
    ''' <remarks>mit Rückgabe von Decimal.MaxValue wird ein Fehlerfall signalisiert</remarks>
    Public Shared Function GetNonIntPart(ByVal objNumVal As Object) As Decimal

        Try
            'Umwandlung sinnvoll :-)
            objNumVal = Convert.ToDecimal(objNumVal, CultureInfo.InvariantCulture)
            ' Fix truncates toward zero, so the fraction keeps the sign: -3.555 gives -0.555.
            ' Input that cannot become a Decimal ends in the catch, which returns Decimal.MaxValue
            ' as the error marker.
            Return (Convert.ToDecimal(objNumVal, CultureInfo.InvariantCulture) - Convert.ToDecimal(Fix(objNumVal), CultureInfo.InvariantCulture))
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Decimal.MaxValue
        End Try

    End Function

    ''' <summary>
    ''' Ermittelt ob eine Zahl gerade oder ungerade ist.
    ''' </summary>
    ''' <param name="intNumber">Die Zahl, deren paarigkeit überprüft werden soll.</param>
    ''' <param name="intRetIfCero">Legt fest, was bei einer 0 zurrückgegeben wird. Standard ist IsCero (3). (ENUM TeldaRix.clsMath.NumberIsEvenOrOddEnum)</param>
    ''' <returns>Wenn Null übergeben wurde, kommt der intRetIfCero zurück. Sonst, bei einem Fehler wird NumberIsEvenOrOddEnum.IsError zurückgegeben, sonst IsEven oder IsOdd als Erfolgs-Rückgabetyp.</returns>
    ''' <remarks>(ENUM TeldaRix.clsMath.NumberIsEvenOrOddEnum)</remarks>
    ''' erstellt am 24.08.2020, letzte Änderung am 26.08.2020
    Public Shared Function NumberIsEvenOrOdd(ByVal intNumber As Integer, Optional intRetIfCero As NumberIsEvenOrOddEnum = NumberIsEvenOrOddEnum.IsCero) As NumberIsEvenOrOddEnum
        Try
            ' Zero is tested first because 0 Mod 2 is 0 and would report IsEven. A negative odd
            ' number gives Mod -1, not 0, so it still reports IsOdd.
            If intNumber = 0 Then
                Return intRetIfCero 'IsCero"
            Else
                If intNumber Mod 2 = 0 Then
                    Return NumberIsEvenOrOddEnum.IsEven
                Else
                    Return NumberIsEvenOrOddEnum.IsOdd
                End If
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return NumberIsEvenOrOddEnum.IsError
        End Try
    End Function

    ''' <summary>
    ''' Gibt die Anzahl der Nachkommastellen (Decimals) zurück
    ''' </summary>
    ''' <param name="objNumVal">eine Nummer, deren Nachkommastellen bestimmt werden sollen</param>
    ''' <returns>die Anzahl der Nachkommastellen (Decimals), -1 im Fehlerfall</returns>
    Public Shared Function GetNumberOfDigits(ByVal objNumVal As Decimal) As Integer
        Dim strTest As String = ""
        Try
            ' Str always writes a period as the decimal separator whatever the culture, so the
            ' search for "." works in every locale. A whole number has no period and gives 0.
            strTest = Str(objNumVal)
            Dim m As Integer = strTest.LastIndexOf(".")
            If m >= 0 Then
                Return strTest.Substring(m + 1).Length
            Else
                Return 0
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Rechnet (exponiert) große Zahlen.
    ''' </summary>
    ''' <param name="basis">Die Basis der Zahl, wird als string übergeben.</param>
    ''' <param name="exponent">Der Exponent der Zahl, wird als string übergeben.</param>
    ''' <returns>Die berechnete Zahl</returns>
    ''' <remarks>VB.Net-Version vom 10.10.2009 auf Binnen-I umgeändert am 11.01.2019</remarks>
    Public Shared Function BigPower(ByVal basis As String, ByVal exponent As String) As String

        Dim i As Integer = 0

        'exponent der 0 abfangen.
        If exponent = "0" Then Return ("1")

        'Berechnung ausführen
        Dim rv As String = basis
        ' The loop runs exponent-1 times, starting from basis itself: "2","3" gives 4 and then 8.
        ' Exponent "1" returns basis unchanged. The exponent must parse as an integer; otherwise
        ' Convert.ToInt32 throws, and nothing is caught.
        Do While i < Convert.ToInt32(exponent, CultureInfo.InvariantCulture) - 1
            rv = Bigmultyply(rv, basis)
            i += 1
        Loop

        Return (rv)
    End Function

    ''' <summary>
    ''' Addiert (große) Zahlen.
    ''' </summary>
    ''' <param name="summanda">Der erste Summand, wird als String übergeben.</param>
    ''' <param name="summadb">Der zweite Summand, wird als String übergeben.</param>
    ''' <returns>Die Summe (des zugehörigen Datentyps)</returns>
    ''' <remarks>VB.Net-Version vom 10.10.2009  auf Binnen-I umgeändert am 11.01.2019</remarks>
    Public Shared Function BigPlus(ByVal summanda As String, ByVal summadb As String) As String

        ' Both operands are padded with leading zeros to equal length, so index i addresses the
        ' same place value in each. For "95" + "7", "07" is used: 5+7=12 writes 2 and carries 1,
        ' then 9+0+1=10 writes 0 and carries 1, and the final carry gives "102".
        Dim tempuebertrag As Integer = 0

        Dim sum As String = String.Empty

        'Längendifferenz summanden
        If summanda.Length > summadb.Length Then summadb = summadb.PadLeft(summanda.Length, "0"c)
        If summadb.Length > summanda.Length Then summanda = summanda.PadLeft(summadb.Length, "0"c)

        'reine berechung
        For i As Integer = summadb.Length - 1 To 0 Step -1

            Dim zwsumma As Integer = 0

            Dim sa As Integer = Convert.ToInt32(summanda(i).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
            Dim sb As Integer = Convert.ToInt32(summadb(i).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)

            zwsumma = sb + sa
            zwsumma += tempuebertrag

            ' Two digits plus a carry never exceed 19, so the carry is 0 or 1. Leading zeros of
            ' the inputs stay in the result: "007" + "1" gives "008".
            If zwsumma >= 10 Then
                Dim zwsummaeiner As Integer = zwsumma Mod 10
                Dim zwsummazehner As Integer = (zwsumma - zwsummaeiner) \ 10

                sum = zwsummaeiner.ToString(CultureInfo.InvariantCulture) & sum
                tempuebertrag = zwsummazehner
            Else
                sum = zwsumma.ToString(CultureInfo.InvariantCulture) & sum
                tempuebertrag = 0
            End If
        Next

        ' A carry left after the highest digit makes the result one digit longer.
        If tempuebertrag <> 0 Then sum = tempuebertrag.ToString(CultureInfo.InvariantCulture) & sum

        Return (sum)
    End Function

    ''' <summary>
    ''' Multipliziert (große) Faktoren.
    ''' </summary>
    ''' <param name="faktora">Der erste Faktor, wird als String übergeben.</param>
    ''' <param name="faktorb">Der zweite Faktor, wird als String übergeben.</param>
    ''' <returns>Das Produkt des Datentyps</returns>
    ''' <remarks>VB.Net-Version vom 10.10.2009 auf Binnen-I umgeändert am 11.01.2019</remarks>
    Public Shared Function Bigmultyply(ByVal faktora As String, ByVal faktorb As String) As String

        Dim vnullen As String = String.Empty
        Dim tempstelle As String = String.Empty
        Dim tempstellen As String = String.Empty

        'rechentemps
        Dim übertrag As Integer = 0

        'Big mult.
        For i As Integer = faktorb.Length - 1 To 0 Step -1
            For j As Integer = faktora.Length - 1 To 0 Step -1

                ' Takes one digit from each factor. The carry is at most 8, since 9*9+8 = 89, so
                ' only a single tens digit moves on. Any non-digit character makes Convert.ToInt32
                ' throw, and nothing is caught here.
                Dim zwprodukt As Integer = Convert.ToInt32(faktora(j).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture) * Convert.ToInt32(faktorb(i).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)

                zwprodukt += übertrag


                If zwprodukt >= 10 Then


                    Dim zwprodukteiner As Integer = zwprodukt Mod 10
                    Dim zwproduktzehner As Integer = (zwprodukt - zwprodukteiner) \ 10

                    tempstelle = zwprodukteiner.ToString(CultureInfo.InvariantCulture) & tempstelle
                    übertrag = zwproduktzehner

                Else
                    tempstelle = zwprodukt.ToString(CultureInfo.InvariantCulture) & tempstelle
                    übertrag = 0
                End If
            Next

            ' A carry left over after the last digit of faktora becomes the highest digit of this
            ' row.
            If übertrag <> 0 Then
                tempstelle = übertrag.ToString(CultureInfo.InvariantCulture) & tempstelle
                übertrag = 0
            End If

            ' Each row is shifted left by appending one zero per digit of faktorb already
            ' processed, and then summed. For 12 * 34 the row for 4 is "48" and the row for 3 is
            ' "36" & "0" = "360", which gives "408". The first BigPlus call gets an empty
            ' tempstellen, which it pads with zeros, so no start value is needed.
            tempstellen = BigPlus(tempstelle & vnullen, tempstellen)

            tempstelle = String.Empty
            vnullen = vnullen & "0"

        Next
        Return (tempstellen)

    End Function

    ''' <summary>
    ''' Bildet den MD5-Hash eines Strings (ASCII-codiert) und gibt ihn als Dezimalzahl zurück.
    ''' </summary>
    ''' <param name="zeichenkette">der zu hashende String</param>
    ''' <returns>Der MD5-Hashcode, der als 40 stelliger Dezimal-String zurückgegeben wird.</returns>
    Public Function GetMD5HashcodeDecimal40FiveRx(ByVal zeichenkette As String) As String


        Dim TempString As String = String.Empty

        Dim ascii As New System.Text.ASCIIEncoding()
        Dim md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()


        Dim byteSource() As Byte
        Dim byteHash() As Byte

        'MD5
        byteSource = ascii.GetBytes(zeichenkette)
        byteHash = md5.ComputeHash(byteSource)

        Dim stringBuilder As New System.Text.StringBuilder()
        For j As Integer = 0 To byteHash.Length - 1
            stringBuilder.Append(byteHash(j).ToString("x2", CultureInfo.InvariantCulture))
        Next 'j


        TempString = stringBuilder.ToString()

        Dim endString As String = "0"

        For i As Integer = 0 To TempString.Length - 1

            Dim tempposition As Integer = TempString.Length - (i + 1)

            Dim tempdez As Integer = 0
            Dim strHexChar As String


            ' The "x2" format writes lowercase hex; upper-casing makes each character match the
            ' Case labels below.
            strHexChar = TempString(i).ToString(CultureInfo.InvariantCulture).ToUpper(CultureInfo.InvariantCulture)

            Select Case strHexChar
                Case "0"
                    tempdez = 0
                Case "1"
                    tempdez = 1
                Case "2"
                    tempdez = 2
                Case "3"
                    tempdez = 3
                Case "4"
                    tempdez = 4
                Case "5"
                    tempdez = 5
                Case "6"
                    tempdez = 6
                Case "7"
                    tempdez = 7
                Case "8"
                    tempdez = 8
                Case "9"
                    tempdez = 9
                Case "A"
                    tempdez = 10
                Case "B"
                    tempdez = 11
                Case "C"
                    tempdez = 12
                Case "D"
                    tempdez = 13
                Case "E"
                    tempdez = 14
                Case "F"
                    tempdez = 15
            End Select
            ' Each hex digit adds its value times 16 to the power of its place, all in decimal
            ' text. For "1f" that is 1*16 + 15*1 = 31. i = 0 is the most significant digit, so
            ' tempposition counts down from 31 to 0 over the 32 hex characters.
            endString = BigPlus(endString, Bigmultyply(BigPower(16.ToString(CultureInfo.InvariantCulture), tempposition.ToString(CultureInfo.InvariantCulture)), tempdez.ToString(CultureInfo.InvariantCulture)))


        Next

        ' An MD5 value is below 2^128, which has at most 39 decimal digits, so the padded result
        ' has 40 characters.
        endString = endString.PadLeft(40, "0"c)
        Return endString
    End Function

#Region "So wahrscheinlich immer verwendete, universell einsetzbare NumValue-Verwendungen"

    ''' <summary>
    ''' Holt einen Double-Wert aus einem übergebenen String oder holt diesen über eine InputBox ab.
    ''' </summary>
    ''' <param name="strInp">VB.Net: optional: parameterbehaftet: Wenn nicht angegeben, so wird der Wert über eine InputBox abgefragt
    ''' <para>VBA: Damit der Aufruf mit den weiteren Parametern geht, muss es als: GetNumVal ("",strInBoxMsg,strInpBoxTitle,null) aufgerufen  werden
    ''' </para></param>
    ''' <param name="vInpBoxMsg">VB.Net: optional: parameterbehaftet: Wenn nicht angegeben, so laut Inpbox-Default-Prompt-Vorgabe (Wenn keine Inputbox angezeigt wird, bleibt dieser Wert unberücksichtigt</param>
    ''' <param name="vInpBoxTitle">VB.Net: optional: parameterbehaftet: Wenn nicht angegeben, so laut Inpbox-Default-Titel-Vorgabe  (Wenn keine Inputbox angezeigt wird, bleibt dieser Wert unberücksichtigt</param>
    ''' <param name="vInpBoxDefVal">VB.Net: optional: parameterbehaftet: Der Vorgabewert der InputBox</param>
    ''' <returns>ein Double Wert </returns>
    ''' <remarks>Wenn ein fehlerhafter oder kein Wert gefunden wurde, so wird Nothing zurückgegeben</remarks>
    ''' erstellt am 01.06.2018, letzte Änderung am 29.01.2019
    Public Shared Function GetNumVal(Optional strInp As String = Nothing, Optional vInpBoxMsg As String = "", Optional vInpBoxTitle As String = "", Optional vInpBoxDefVal As Object = Nothing) As Double?
        'aufsplitten, umändern, falls erstes Zeichen ein $ ist
        Dim NumValueDisplayStr As String = ""

        Dim blnStartsWithMinus As Boolean

        If String.IsNullOrEmpty(strInp) Then
            If String.IsNullOrEmpty(vInpBoxMsg) Then vInpBoxMsg = "Bitte einen numerischen Wert eingeben."
            If String.IsNullOrEmpty(vInpBoxTitle) Then vInpBoxTitle = "InputBox für numerische Werte"

            ' When the user cancels, InputBox returns an empty string, which leads to the Nothing
            ' return below.
            strInp = InputBox(vInpBoxMsg, vInpBoxTitle, CStr(clsNullAndNothing.Nothing2NullStr(vInpBoxDefVal)))

        End If

        NumValueDisplayStr = strInp.ToString

        ' The sign is taken from the first '-' that is followed by a numeric character. This is
        ' decided before trimming, and the '-' is put back in front afterwards, so "-5" yields -5.
        Dim intMinusPos As Integer = NumValueDisplayStr.IndexOf("-")
        If intMinusPos >= 0 AndAlso intMinusPos < NumValueDisplayStr.Length - 1 Then
            If IsNumeric(NumValueDisplayStr.Substring(intMinusPos + 1, 1)) Then
                blnStartsWithMinus = True
            End If
        End If
        NumValueDisplayStr = clsString.CutNonNumericEndChar(NumValueDisplayStr)

        NumValueDisplayStr = clsString.CutNonNumericStartChar(NumValueDisplayStr)

        ' Return Nothing here yields a null Double?, not 0.
        If NumValueDisplayStr = "" Then
            Return Nothing
        Else
            ' Commas become periods and parsing is culture-invariant, so "3,5" and "3.5" both give
            ' 3.5. Text that is still not a number makes Double.Parse throw, and nothing is caught
            ' here.
            NumValueDisplayStr = Replace(NumValueDisplayStr, ",", ".")
            If blnStartsWithMinus Then
                NumValueDisplayStr = "-" + NumValueDisplayStr
            End If
            Return Double.Parse(NumValueDisplayStr, CultureInfo.InvariantCulture)
        End If
    End Function
#End Region

    ''' <summary>
    ''' Gibt die Abweichung vom Vergleichswert aus
    ''' </summary>
    ''' <param name="vValue">der zu bearbeitende Wert</param>
    ''' <param name="vValueRef">der Vergleichswert</param>
    ''' <param name="vRetValOnDivisionByCero">DER RÜCKGABEWERT, FALLS DER DIVISOR Cero IST</param>
    ''' <param name="vRetAbsValue">legt fest, ob der Rückgabewert ÜBER DIE STANDARD-abs()-FUNKTION GELIEFERT wird, oder nicht</param>
    ''' <param name="vRoundOnDigits">Anzahl der Nachkommastellen, auf die gerundet wird; bei negativem Wert (Default -1) wird nicht gerundet</param>
    ''' <returns>der Rückgabewer als Double</returns>
    ''' <remarks>
    ''' Wenn der Vergleichswert zero ist, so wird vRetValOnDivisionByCero als Rückgabewert zurückgegeben, außer der zu bearbeitende Wert ist selbst Null, dann 0.</remarks>
    ''' erstellt am 11.02.2020, letzte Änderung am 17.06.2022
    Public Shared Function GetDeviation(ByVal vValue As Double, ByVal vValueRef As Double, Optional vRetValOnDivisionByCero As Double = 1, Optional vRetAbsValue As Boolean = False, Optional vRoundOnDigits As Integer = -1) As Double?
        Try
            Dim dblResult As Double
            ' Relative deviation from the reference: value 110 with reference 100 gives 0.1, value
            ' 90 gives -0.1. With a reference of 0, a zero value gives 0 and any other value gives
            ' vRetValOnDivisionByCero (default 1).
            If vValueRef <> 0 Then
                dblResult = (vValue - vValueRef) / vValueRef
            Else
                If vValue = 0 Then
                    dblResult = 0
                Else
                    dblResult = vRetValOnDivisionByCero
                End If
            End If
            If vRetAbsValue Then dblResult = Math.Abs(dblResult)

            ' Math.Round without a MidpointRounding rounds half to even, and Abs has already been
            ' applied. A digit count above 15 throws, and the catch turns that into Nothing.
            If vRoundOnDigits >= 0 Then dblResult = Math.Round(dblResult, vRoundOnDigits)

            Return dblResult
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bestimmt die Differenz zur nächsten ganzen Zahl und liefert je nach Vorzeichen die nächste Zahl und zwar mit 1 als Differenz.
    ''' </summary>
    ''' <param name="dblX"></param>
    ''' <returns>die nächste ganze Zahl</returns>
    ''' <remarks>Gilt nur bei Datentyp Double</remarks>
    Public Shared Function GetNextInteger(ByVal dblX As Double) As Double

        'ist der gefixte Wert gleich dem originalen Wert, so mache eine einfache Rückgabe
        If (dblX - Fix(dblX) = 0) Then Return dblX

        'Ist der gefixte Wert ungleich dem originalen Wert, so hebe sich das Vorzeichen auf
        Return (Fix(dblX) + (1 * Math.Sign(dblX)))

    End Function

    ''' <summary>
    ''' Rundet einen Double-Wert relativ zu seiner Größe auf unterschiedliche Digits
    ''' </summary>
    ''' <param name="dblNumVal">Der zu rundende Wert.</param>
    ''' <param name="intDigitsIfLen3">Die Zahl der Digits, die zu den 3 nach Größe von dblNumVal bestimmten Stellen dazu kommt</param>
    ''' <param name="vMinDigits">Wenn angegeben, wird auf mindestens so viele Nachkommastellen gerundet.</param>
    ''' <returns>Der gerundete Wert</returns>
    ''' <remarks>Es empfiehlt sich immer, den verstellbaren Digit-Wert vom Anwender abzufragen, und in die Funktion einzuspeisen.</remarks>
    ''' erstellt am 05.12.2021, letzte Änderung am 05.12.2021
    Public Shared Function RoundValRel(dblNumVal As Double, Optional intDigitsIfLen3 As Integer = 0, Optional vMinDigits As Integer = Integer.MinValue) As Double?
        Try
            Dim NumDigitsToRound As Integer

            'Bei 0 direkt 0 zurückgeben
            If (dblNumVal.Equals(0)) Then
                ' Zero has no significant digit to count, so it returns before the string
                ' analysis.
                Return 0

            End If

            Dim dblABSNumVal As Double = Math.Abs(dblNumVal)
            Dim strNumValStringView = dblABSNumVal.ToString(CultureInfo.InvariantCulture)

            'NumVal stringifizieren, falls noch kein Dezimalpunkt vorhanden
            If (strNumValStringView.IndexOf(".") = -1) Then
                ' Appending a period lets IndexOf find the integer length of whole numbers: "250"
                ' becomes "250." with index 3.
                strNumValStringView = strNumValStringView & "."

            End If

            Dim intIndexOfPeriod As Integer
            ' For values of at least 1, the period index equals the count of integer digits, so 3
            ' + intDigitsIfLen3 significant digits remain. For 12.3456 the index is 2, which
            ' leaves 1 decimal and gives 12.3. With more integer digits than that sum the count
            ' turns negative and the value is rounded to tens, hundreds, ...: 1234.5678 gives 1230.
            If (dblABSNumVal >= 1) Then
                intIndexOfPeriod = strNumValStringView.IndexOf(".")
                NumDigitsToRound = 3 + intDigitsIfLen3 - intIndexOfPeriod

            Else
                ' For values below 1 the zeros after "0." are counted. 0.001234 has 2, so 5
                ' decimals are kept, giving 0.00123.
                intIndexOfPeriod = 0
                Dim tempdigit As String = strNumValStringView.Substring(2 + intIndexOfPeriod, 1)
                Do While tempdigit.Equals("0")
                    intIndexOfPeriod += 1
                    tempdigit = strNumValStringView.Substring(2 + intIndexOfPeriod, 1)

                Loop
                NumDigitsToRound = intIndexOfPeriod + (3 + intDigitsIfLen3)

            End If
            ' Integer.MinValue means vMinDigits was not given. Otherwise it can raise the decimal
            ' count but never lower it.
            If (vMinDigits > Integer.MinValue) Then
                NumDigitsToRound = Math.Max(NumDigitsToRound, vMinDigits)
            End If

            If NumDigitsToRound < 0 Then Return Math.Round(dblNumVal / 10 ^ -NumDigitsToRound, MidpointRounding.AwayFromZero) * 10 ^ -NumDigitsToRound
            Return Math.Round(dblNumVal, NumDigitsToRound, MidpointRounding.AwayFromZero)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rundet eine Zahl auf die definierte Nachkommastellen aus
    ''' </summary>
    ''' <param name="dblNumVal">Der zu rundende Wert.</param>
    ''' <param name="intDigits">Die Zahl der Nachkommastellen, die der zu rundende Wert haben soll</param>
    ''' <returns>Der ausgerundete Wert in Nachkommastellen Decimals-Form</returns>
    ''' erstellt am 09.05.2020, letzte Änderung am 09.05.2020
    Public Shared Function RoundVal(dblNumVal As Double, intDigits As Integer) As Double?
        Try
            ' AwayFromZero rounds 2.5 to 3, where the default would give 2. Digit counts outside 0
            ' to 15 throw and come back as Nothing.
            Return (Math.Round(dblNumVal, intDigits, MidpointRounding.AwayFromZero))
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMessage, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rundet einen Double-Wert sinnvoll auf 0 ab, falls er kleiner als dblMinAbsValNotToBeCero ist.
    ''' </summary>
    ''' <param name="dblNumVal">der zu rundende double-Wert</param>
    ''' <param name="dblMinAbsValNotToBeCero">die Grenze, ab wann ein Wert grade noch für ein CERO steht</param>
    ''' <returns>double-Wert, 0-gerundet oder ganz x'beliebiger Wert</returns>
    ''' erstellt am 23.08.2022, letzte Änderung am 03.07.2024
    Public Function RoundToCeroDbl(ByVal dblNumVal As Double, Optional dblMinAbsValNotToBeCero As Double = 1.0E-12) As Double
        If (dblNumVal.Equals(0)) Then
            Return 0

        End If
        ' With the default threshold of 1e-12, both 5e-13 and -5e-13 return 0, while 1e-12 itself
        ' is kept.
        If (Math.Abs(dblNumVal) < dblMinAbsValNotToBeCero) Then Return 0
        Return dblNumVal

    End Function

#Region "Math-Dll-Funktionen"
    ''' <summary>
    ''' Addiert (variable viele) Double-Werte
    ''' </summary>
    ''' <param name="dblValues">die unendliche Reihe an Werten, welche addiert werden sollen</param>
    ''' <returns>die Summe der addierten Werte</returns>
    ''' erstellt am 12.01.2022
    Public Function AddDoubleValues(ParamArray dblValues() As Double) As Double
        Try

            Dim dblVal As Double

            Dim decBaseVal As Decimal = 0
            For Each dblVal In dblValues
                ' Summing in Decimal avoids binary drift: 0.1 + 0.2 gives 0.3 rather than
                ' 0.30000000000000004. NaN, infinity or values beyond the Decimal range make CDec
                ' throw, and then Double.MaxValue is returned as the error marker. With no
                ' arguments the sum is 0.
                decBaseVal = decBaseVal + CDec(dblVal)
            Next

            Return CDbl(decBaseVal)

        Catch ex As Exception
            Return Double.MaxValue
        End Try
    End Function

    ''' <summary>
    ''' Zieht von einem Ausgangswert variabel viele Double-Werte ab
    ''' </summary>
    ''' <param name="dblBaseValue">der Ausgangswert, von welchem die unendliche Menge abgezogen wird</param>
    ''' <param name="dblValues">die unendliche Menge von Werten, welche vom Ausgangswert abgezogen werden werden</param>
    ''' <returns>der Restbetrag als Double</returns>
    ''' erstellt am 12.01.2022
    Public Function SubtractDoubleValues(ByVal dblBaseValue As Double, ParamArray dblValues() As Double) As Double
        Try

            Dim dblVal As Double

            Dim decBaseVal As Decimal = CDec(dblBaseValue)
            For Each dblVal In dblValues
                ' This uses the same Decimal accumulation as AddDoubleValues, and Double.MaxValue
                ' again marks a failed conversion.
                decBaseVal = decBaseVal - CDec(dblVal)
            Next

            Return CDbl(decBaseVal)

        Catch ex As Exception
            Return Double.MaxValue
        End Try
    End Function

    ''' <summary>
    ''' Bestimmt aus zwei Arrays die Schnittmengen-Elemente, quasi die Array-Inhalte, welche in beiden Arrays vorhanden sind.
    ''' </summary>
    ''' <param name="A">Wird erwartet als Suchargument und gibt vor, welche Datentypen zurückgegeben werden</param>
    ''' <param name="B">Ist die Schnittbedingung</param>
    ''' <returns>Array der Datentypen: Schnittmengenelemente</returns>
    ''' erstellt am 20.11.2024, 
    Public Function GetIntersection_Int32(ByRef A As Integer(), ByRef B As Integer()) As Integer()
        ' When either array is empty, the shared empty array is returned without running
        ' Intersect.
        If (Not (A.Length > 0) OrElse Not (B.Length > 0) OrElse (A Is Array.Empty(Of Integer)())) OrElse (B Is Array.Empty(Of Integer)()) Then Return Array.Empty(Of Integer)()
        ' Intersect returns each common value once, in the order of its first occurrence in A: A =
        ' {3,1,3,2} and B = {2,3} give {3,2}.
        Dim IntIEnumerable = Enumerable.Intersect(A, B)
        Return IntIEnumerable.ToArray

    End Function

    ''' <summary>
    ''' Bestimmt aus zwei Arrays die Schnittmengen-Elemente, quasi die Array-Inhalte, welche in beiden Arrays vorhanden sind.
    ''' </summary>
    ''' <param name="A">Wird erwartet als Suchargument und gibt vor, welche Datentypen zurückgegeben werden</param>
    ''' <param name="B">Ist die Schnittbedingung</param>
    ''' <param name="MyStringComparer">der String Comparer, falls dieser überschrieben werden soll. Ohne Angabe wird der Standard-Vergleich (ordinal, mit Beachtung der Groß-/Kleinschreibung) verwendet.</param>
    ''' <returns>Array der Datentypen: Schnittmengenelemente</returns>
    Public Function GetIntersection_String(ByRef A As String(), ByRef B As String(), Optional MyStringComparer As System.StringComparer = Nothing) As String()
        If (Not (A.Length > 0) OrElse Not (B.Length > 0) OrElse (A Is Array.Empty(Of String)())) OrElse (B Is Array.Empty(Of String)()) Then Return Array.Empty(Of String)()
        Dim StringIEnumerable As IEnumerable(Of String)
        If MyStringComparer Is Nothing Then
            StringIEnumerable = Enumerable.Intersect(A, B)
        Else
            ' With a comparer the element kept is the one from A. With
            ' StringComparer.OrdinalIgnoreCase, {"Abc"} and {"ABC"} give {"Abc"}.
            StringIEnumerable = Enumerable.Intersect(A, B, MyStringComparer)
        End If
        Return StringIEnumerable.ToArray

    End Function

    ''' <summary>
    ''' prüft, ob ein gelieferter Double-Wert zu einem Integer umgesetzt werden soll. Berechnet sich aus Double-ValueToInteger-Dif. zu Double-value-Relation. Wenn diese Relation kleiner als der Parameter wird, so wird der gerundete Wert geliefert.
    ''' </summary>
    ''' <param name="dblValue">der zu testende Wert</param>
    ''' <param name="dblMaxAllowedRelationOfDiffToIntAndValue">die maximal erlaubte Relation der Differenz zum Integer und dem Wert
    ''' </param>
    ''' <returns>der neue Wert, welcher als richtig gerundeter Integer oder auch als ursprünglicher Wert zurückgegeben wird</returns>
    Public Shared Function TrimDoubleValueToInt(dblValue As Double, Optional dblMaxAllowedRelationOfDiffToIntAndValue As Double = 1.0E-9) As Double

        Dim dblValueAsInt As Double = Math.Round(dblValue, 0, MidpointRounding.AwayFromZero)
        Dim dblValueDif As Double = Math.Abs(dblValue - dblValueAsInt)
        ' The tolerance is relative to the value. 3.0000000001 differs by 1e-10, a ratio of about
        ' 3.3e-11, so 3 is returned. 0.5 differs by 0.5, a ratio of 1, so it is kept. For 0 the
        ' ratio is 0/0 = NaN, the comparison is false, and 0 is returned unchanged.
        Dim dblRel As Double = dblValueDif / Math.Abs(dblValue)

        If (dblRel < dblMaxAllowedRelationOfDiffToIntAndValue) Then dblValue = dblValueAsInt

        Return dblValue

    End Function

    ''' <summary>
    ''' COM-Variante von TrimDoubleValueToInt
    ''' </summary>
    ''' <param name="dblValue"></param>
    ''' <param name="dblMaxAllowedRelationOfDiffToIntAndValue"></param>
    ''' <returns></returns>
    Public Function TrimDoubleValueToIntCOM(dblValue As Double, Optional dblMaxAllowedRelationOfDiffToIntAndValue As Double = 1.0E-9) As Double

        ' Shared members are not part of the COM class interface, so this instance method exposes
        ' the shared one to COM callers.
        Return TrimDoubleValueToInt(dblValue, dblMaxAllowedRelationOfDiffToIntAndValue)

    End Function

#End Region
End Class
