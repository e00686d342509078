Imports System.Runtime.InteropServices
Imports System.Windows.Forms
''' <summary>
''' ComClass exposes the public instance members to COM. Shared members are not reachable from COM
''' clients; the instance twins ending in COM make that logic callable there.
''' </summary>
<ComClass()>
Public Class clsDateTime

#Region "Konstanten-Defs"
    'Diese Werte können als fest vorgegebene Minimal- bzw. Maximalwerte genutzt werden, z.B. um einen Wert
    'aus der Validierung herauszunehmen, anstatt ihn als "NULL" zu behandeln.
    Public Const conDateTimeMinValueNET As DateTime = #1/1/0001 12:00:00 AM#
    ''' <summary>
    ''' The OLE Automation date zero, the value an empty VBA or COM date holds. Below it serves as a
    ''' "no value" marker.
    ''' </summary>
    Public Const conDateTimeMinValueVBA As DateTime = #12/30/1899 12:00:00 AM#
    Public Const conDateTimeMaxValueNET As DateTime = #12/31/9999 11:59:59 PM#
    Public Const conDateTimeMaxValueVBA As DateTime = #12/31/9999 11:59:59 PM#
    ''' <summary>
    ''' Stays within the range the Windows Forms DateTimePicker accepts; it is the default upper
    ''' bound of the dialog.
    ''' </summary>
    Public Const conDateTimeMaxValueDateTimePicker As DateTime = #12/31/9998 12:00:00 AM#

#End Region

#Region "Klassen-Enums"
    ''' <summary>
    ''' Konstanten für die ParameterLimitierung der Now()-Rückgabe
    ''' </summary>
    Public Enum DateTimeNowPrecisionEnum
        ''' <summary>
        ''' NowOnPrecision does not handle this value and returns the untruncated current time.
        ''' NormalizeDateValue rejects it.
        ''' </summary>
        OnMaxMaxPrecision = -1
        OnYear = 1
        OnMonth = 2
        OnDay = 3
        OnHour = 4
        OnMinute = 5
        OnSecond = 6
        OnMillisecond = 7
    End Enum
    ''' <summary>
    ''' Konstanten für die Formatstring-Ausgabe via Funktion clsDateTime.GetDateFormatString
    ''' </summary>
    Public Enum DateTimeFormatEnum
        ''' <summary>
        ''' Ergebnis ohne Uhrzeit z.B. '2016-03-23' --- ISO-Norm
        ''' </summary>
        IsoDateOnDay = 1
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. '2016-03-23T15:00:00' --- ISO-Norm
        ''' </summary>
        IsoDateOnHour = 2
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. '2016-03-23T15:17:00' --- ISO-Norm
        ''' </summary>
        IsoDateOnMinute = 3
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. '2016-03-23T15:17:13' --- ISO-Norm
        ''' </summary>
        IsoDateOnSecond = 4
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. '2016-03-23T15:17:13.456' --- ISO-Norm
        ''' </summary>
        IsoDateOnMillisecond = 5

        ''' <summary>
        ''' Ergebnis ohne Uhrzeit, z.B. "31.12.2016"
        ''' </summary>
        DateOnlyGerman = 11
        ''' <summary>
        ''' Ergebnis ohne Uhrzeit; z.B. "2016-12-31"
        ''' </summary>
        DateOnlyInternat = 12

        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. "31.12.2016 15:17"
        ''' </summary>
        DateWithTimeOnMinuteGerman = 21
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. "2016-03-23 15:17" in internationaler Schreibweise
        ''' </summary>
        DateWithTimeOnMinuteInternat = 22
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. "23.03.2016 15:00"
        ''' </summary>
        DateWithTimeOnHourInternat = 23

        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. "31.12.2016 15:17:55" mit Sekunden
        ''' </summary>
        DateWithTimeOnSecondGerman = 31
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. "2016-03-23 15:17:55" in internationaler Schreibweise 
        ''' </summary>
        DateWithTimeOnSecondInternat = 32
        ''' <summary>
        ''' Ergebnis mit Uhrzeit z.B. "2016-03-23 15:17:55.123" in internationaler Schreibweise 
        ''' </summary>
        DateWithTimeOnMillisecondInternat = 33

        'Dateinamen-Formate für Dateien mit Zeitstempel
        FileNameOnMillisecond = 101
        FileNameOnSecond = 102
        FileNameOnMinute = 103
        FileNameOnHour = 104
        FileNameOnDay = 105
        FileNameOnMonth = 106
        FileNameOnYear = 107

        'Namen aus anderen Versionen
        DateAndTimeWithSeconds = DateWithTimeOnSecondGerman
        LocalDateAndTime = DateWithTimeOnMinuteGerman
        DateTimeDefaultSepDotsMinutes = DateWithTimeOnMinuteGerman
        FilenameSortable = FileNameOnSecond
        FileNameDateTime = FileNameOnSecond
    End Enum
    ''' <summary>
    ''' The values match the calendar month numbers, so they can be passed as month arguments, e.g.
    ''' to GetFirstDayOfMonth.
    ''' </summary>
    Public Enum MonthEnum
        Januar = 1
        Februar = 2
        Maerz = 3
        April = 4
        Mai = 5
        Juni = 6
        Juli = 7
        August = 8
        September = 9
        Oktober = 10
        November = 11
        Dezember = 12
    End Enum
#End Region

    ''' <summary>
    ''' Standard-Datumsformatierung für Ausgabezwecke im Programm.
    ''' </summary>
    ''' <param name="dtmIn"></param>
    ''' <param name="strFormat"></param>
    ''' <returns></returns>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Overloads Shared Function FormatDateTimeIXLARO(ByVal dtmIn As DateTime?, Optional ByVal strFormat As String = "dd.MM.yyyy", Optional ByVal strRetIfNothing As String = "") As String
        Try
            If dtmIn Is Nothing Then Return strRetIfNothing
            Return Convert.ToDateTime(dtmIn).ToString(strFormat)
        Catch ex As Exception
            ' Errors are logged and shown here. Callers get the text "$ERROR$" instead of an
            ' exception, e.g. for an invalid format string.
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' Liefert einen Formatstring für Validierungszwecke mit IsDate und als Format-Param für die Formatierung in DisplayString-Funktionen
    ''' </summary>
    ''' <param name="intDateTimeFormatID">ID des gewünschten Formats gemäß IDs in clsDatetime.DateTimeFormatEnum</param>
    ''' <param name="blnTimeInBrackets">Flag, das basierend auf dem Format einer Stunden- Minuten- oder Sekundenangabe diesen in Klammern gesetzt ausgeben soll, wenn es dargestellt wird.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDateFormatString(intDateTimeFormatID As DateTimeFormatEnum, Optional blnTimeInBrackets As Boolean = False) As String
        Select Case intDateTimeFormatID
            Case DateTimeFormatEnum.DateOnlyGerman : Return "dd.MM.yyyy"
            Case DateTimeFormatEnum.DateOnlyInternat : Return "yyyy-MM-dd"

            Case DateTimeFormatEnum.DateWithTimeOnHourInternat
                If blnTimeInBrackets Then
                    ' Minutes are printed as a literal 00, whatever the actual minute.
                    Return "yyyy-MM-dd (HH:00)"
                Else
                    Return "yyyy-MM-dd HH:00"
                End If
            Case DateTimeFormatEnum.DateWithTimeOnMinuteGerman
                If blnTimeInBrackets Then
                    Return "dd.MM.yyyy (HH:mm)"
                Else
                    Return "dd.MM.yyyy HH:mm"
                End If

            Case DateTimeFormatEnum.DateWithTimeOnMinuteInternat
                If blnTimeInBrackets Then
                    Return "yyyy-MM-dd (HH:mm)"
                Else
                    Return "yyyy-MM-dd HH:mm"
                End If


            Case DateTimeFormatEnum.DateWithTimeOnSecondGerman
                If blnTimeInBrackets Then
                    Return "dd.MM.yyyy (HH:mm:ss)"
                Else
                    Return "dd.MM.yyyy HH:mm:ss"
                End If
            Case DateTimeFormatEnum.DateWithTimeOnSecondInternat
                If blnTimeInBrackets Then
                    Return "yyyy-MM-dd (HH:mm:ss)"
                Else
                    Return "yyyy-MM-dd HH:mm:ss"
                End If
            Case DateTimeFormatEnum.DateWithTimeOnMillisecondInternat
                If blnTimeInBrackets Then
                    Return "yyyy-MM-dd (HH:mm:ss.fff)"
                Else
                    Return "yyyy-MM-dd HH:mm:ss.fff"
                End If

            Case DateTimeFormatEnum.IsoDateOnDay : Return "yyyy-MM-dd"
            ' Minutes and seconds are written as literal zeros, so the text is truncated to the
            ' hour, not rounded.
            Case DateTimeFormatEnum.IsoDateOnHour : Return "yyyy-MM-ddTHH:00:00"
            Case DateTimeFormatEnum.IsoDateOnMinute : Return "yyyy-MM-ddTHH:mm:00"
            Case DateTimeFormatEnum.IsoDateOnSecond : Return "yyyy-MM-ddTHH:mm:ss"
            Case DateTimeFormatEnum.IsoDateOnMillisecond : Return "yyyy-MM-ddTHH:mm:ss.fff"

            Case DateTimeFormatEnum.FileNameOnMinute
                ' Fixed-width fields from year down and no ':' keep the names valid on Windows and
                ' make them sort as plain text in time order.
                Return "yyyyMMdd-HHmm"
            Case DateTimeFormatEnum.FileNameOnSecond
                Return "yyyyMMdd-HHmmss"
            Case DateTimeFormatEnum.FileNameOnMillisecond
                Return "yyyyMMdd-HHmmss-fff"

            Case DateTimeFormatEnum.FileNameOnHour
                Return "yyyyMMdd-HH"
            Case DateTimeFormatEnum.FileNameOnDay
                Return "yyyyMMdd"
            Case DateTimeFormatEnum.FileNameOnMonth
                Return "yyyyMM"
            Case DateTimeFormatEnum.FileNameOnYear
                Return "yyyy"

            Case Else
                ' Unknown IDs fall back to full ISO with milliseconds.
                Return "yyyy-MM-ddTHH:mm:ss.fff"
        End Select

    End Function

    ''' <summary>
    ''' Liefert Now(), beschnitten auf die angegebene Präzision (optional gerundet anhand der nächstfeineren Stufe)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough>
    Public Shared Function NowOnPrecision(Optional intDateTimeNowPrecision As DateTimeNowPrecisionEnum = DateTimeNowPrecisionEnum.OnSecond, Optional blnDoRoundFromNextPrecisionLevel As Boolean = True) As DateTime
        ' Read once and used only for the month, year and fallback cases. The other cases fetch
        ' the time again inside their helpers.
        Dim dtmNow As DateTime = Now()
        Try

            Select Case intDateTimeNowPrecision
                Case DateTimeNowPrecisionEnum.OnMillisecond
                    Return GetDateTimeOnMilliSecond(blnDoRoundFromNextPrecisionLevel)

                Case DateTimeNowPrecisionEnum.OnSecond
                    Return GetDateTimeOnSecond(blnDoRoundFromNextPrecisionLevel)

                Case DateTimeNowPrecisionEnum.OnMinute
                    Return GetDateTimeOnMinute(blnDoRoundFromNextPrecisionLevel)

                Case DateTimeNowPrecisionEnum.OnHour
                    Return GetDateTimeOnHour(blnDoRoundFromNextPrecisionLevel)

                Case DateTimeNowPrecisionEnum.OnDay
                    ' Midnight of today; the rounding flag has no effect at this level.
                    Return Date.Today

                Case DateTimeNowPrecisionEnum.OnMonth
                    Dim dtm As DateTime = DateSerial(dtmNow.Year, dtmNow.Month, 1)
                    ' The halfway point is fixed at day 15, whatever the month length: 16 March
                    ' becomes 1 April, and 15 March stays 1 March.
                    If (blnDoRoundFromNextPrecisionLevel) AndAlso (dtmNow.Day > 15) Then
                        dtm = dtm.AddMonths(1) 'Runden weil der Tag > 15
                    End If
                    Return dtm

                Case DateTimeNowPrecisionEnum.OnYear
                    Dim dtm As DateTime = DateSerial(dtmNow.Year, 1, 1)
                    ' July to December round to 1 January of the next year; January to June give 1
                    ' January of the current one.
                    If (blnDoRoundFromNextPrecisionLevel) AndAlso (dtmNow.Month > 6) Then
                        dtm = dtm.AddYears(1) 'Runden weil der Monat > 6
                    End If
                    Return dtm

            End Select

            ' Reached for OnMaxMaxPrecision and any other unlisted value: the plain current time,
            ' not truncated.
            Return dtmNow

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reduziert die aktuelle Zeit um Minuten, Sekunden und Millisekunden
    ''' </summary>
    ''' <param name="blnRoundHourValOnMinutes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough>
    Public Shared Function GetDateTimeOnHour(Optional blnRoundHourValOnMinutes As Boolean = True) As DateTime
        Return LimitDateTimeOnHours(Now(), blnRoundHourValOnMinutes)
    End Function

    ''' <summary>
    ''' Reduziert die aktuelle Zeit um Sekunden und Millisekunden
    ''' </summary>
    ''' <param name="blnRoundMinValOnSeconds"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough>
    Public Shared Function GetDateTimeOnMinute(Optional blnRoundMinValOnSeconds As Boolean = True) As DateTime
        Return LimitDateTimeOnMinutes(Now(), blnRoundMinValOnSeconds)
    End Function

    ''' <summary>
    ''' Reduziert die aktuelle Zeit um Millisekunden
    ''' </summary>
    ''' <param name="blnRoundSecValOnMilliseconds"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough>
    Public Shared Function GetDateTimeOnSecond(Optional blnRoundSecValOnMilliseconds As Boolean = True) As DateTime
        Return LimitDateTimeOnSeconds(Now(), blnRoundSecValOnMilliseconds)
    End Function
    ''' <summary>
    ''' Reduziert die aktuelle Zeit um Mikrosekunden
    ''' </summary>
    <DebuggerStepThrough>
    Public Shared Function GetDateTimeOnMilliSecond(Optional blnRoundMilliSecValOnMicroseconds As Boolean = True) As DateTime
        ' This wrapper rounds by default, while LimitDateTimeOnMilliSeconds defaults to no
        ' rounding.
        Return LimitDateTimeOnMilliSeconds(Now(), blnRoundMilliSecValOnMicroseconds)
    End Function
    ''' <summary>
    ''' Reduziert eine Datumsangabe um die Uhrzeit.
    ''' </summary>
    ''' <param name="dtmIn">Eine Datumsangabe</param>
    ''' <returns>Datumsangabe ohne Uhrzeit</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Public Shared Function GetDateOnly(ByVal dtmIn As DateTime?, Optional ByVal objRetIfNothing As Object = Nothing) As DateTime?
        Try
            ' For a Nothing input, objRetIfNothing is returned; it defaults to Nothing.
            If dtmIn Is Nothing Then Return objRetIfNothing
            Return dtmIn.Value.Date

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reduziert eine Datumsangabe um das Datum.
    ''' </summary>
    ''' <param name="dtmIn">Eine Datumsangabe</param>
    ''' <returns>Zeit als TimeSpan ohne Datumsangabe</returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough>
    <ComVisible(False)>
    Public Shared Function GetTimeOnly(ByVal dtmIn As DateTime?, Optional ByVal objRetIfNothing As Object = Nothing) As TimeSpan?
        Try
            If dtmIn Is Nothing Then Return objRetIfNothing
            ' TimeOfDay keeps fractions: 14:05:30.250 gives 14:05:30.2500000.
            Return dtmIn.Value.TimeOfDay

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reduziert eine Datumsangabe um Minuten, Sekunden und Millisekunden
    ''' </summary>
    ''' <param name="dtmIn">Eine Datumsangabe</param>
    ''' <param name="blnRoundHourValOnMinutes">Flag. Wenn true, wird ab 30 Minuten auf die nächste Stunde gerundet</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function LimitDateTimeOnHours(ByVal dtmIn As DateTime?, Optional blnRoundHourValOnMinutes As Boolean = True, Optional ByVal objRetIfNothing As Object = Nothing) As DateTime?
        Try
            If dtmIn Is Nothing Then Return objRetIfNothing
            Dim dtm As DateTime = dtmIn.Value
            ' Captured before the truncation below overwrites dtm, because the rounding decision
            ' needs the original minute.
            Dim intMinutes As Integer = dtm.Minute

            'Abschneiden auf die Stunde
            dtm = Convert.ToDateTime(dtm.ToString("yyyy-MM-ddTHH:00"))

            ' Only the minute counts and seconds are ignored: 14:30:00 becomes 15:00, while
            ' 14:29:59 becomes 14:00. 23:30 rolls over to 00:00 of the next day.
            If (blnRoundHourValOnMinutes) AndAlso (intMinutes >= 30) Then
                dtm = dtm.AddHours(1)
            End If
            Return dtm

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reduziert eine Datumsangabe um Sekunden und Millisekunden
    ''' </summary>
    ''' <param name="dtmIn">Eine Datumsangabe</param>
    ''' <param name="blnRoundMinValOnSeconds">Flag. Wenn true, wird ab 30 Sekunden auf die nächste Minute gerundet</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function LimitDateTimeOnMinutes(ByVal dtmIn As DateTime?, Optional blnRoundMinValOnSeconds As Boolean = True, Optional ByVal objRetIfNothing As Object = Nothing) As DateTime?
        Try
            If dtmIn Is Nothing Then Return objRetIfNothing
            Dim dtm As DateTime = dtmIn.Value
            ' Only the second counts: 14:17:30 becomes 14:18, while 14:17:29.999 becomes 14:17.
            Dim intSeconds As Integer = dtm.Second

            'Abschneiden auf die Minute
            dtm = Convert.ToDateTime(dtm.ToString("yyyy-MM-ddTHH:mm"))

            If (blnRoundMinValOnSeconds) AndAlso (intSeconds >= 30) Then
                dtm = dtm.AddMinutes(1)
            End If
            Return dtm

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reduziert eine Datumsangabe um Millisekunden
    ''' </summary>
    ''' <param name="dtmIn">Eine Datumsangabe</param>
    ''' <param name="blnRoundSecValOnMilliseconds">Flag. Wenn true, wird ab 500 Millisekunden auf die nächste Sekunde gerundet</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function LimitDateTimeOnSeconds(ByVal dtmIn As DateTime?, Optional blnRoundSecValOnMilliseconds As Boolean = True, Optional ByVal objRetIfNothing As Object = Nothing) As DateTime?
        Try
            If dtmIn Is Nothing Then Return objRetIfNothing
            Dim dtm As DateTime = dtmIn.Value
            Dim intMilliSeconds As Integer = dtm.Millisecond

            'Abschneiden auf die Sekunde
            dtm = Convert.ToDateTime(dtm.ToString("yyyy-MM-ddTHH:mm:ss"))

            'Auf die Sekunde aufrunden, wenn >= halbe Sekunde
            If (blnRoundSecValOnMilliseconds) AndAlso (intMilliSeconds >= 500) Then
                dtm = dtm.AddSeconds(1)
            End If
            Return dtm

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reduziert eine Datumsangabe um Mikrosekunden; anhand des optionalen Round-Parameters wird auf die volle Millisekunde gerundet
    ''' </summary>
    ''' <param name="dtmIn">Eine Datumsangabe</param>
    ''' <param name="blnRoundMilliSecValOnMicroseconds">Flag. Wenn true, wird ab mehr als 500 Mikrosekunden auf die nächste Millisekunde gerundet</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Shared Function LimitDateTimeOnMilliSeconds(ByVal dtmIn As DateTime?, Optional blnRoundMilliSecValOnMicroseconds As Boolean = False, Optional ByVal objRetIfNothing As Object = Nothing) As DateTime?
        ' Declared outside the Try and filled only when rounding is requested. It is read only
        ' under the same flag, so its default 0 never counts.
        Dim intMicroSeconds As Integer
        Try
            If dtmIn Is Nothing Then Return objRetIfNothing
            Dim dtm As DateTime = dtmIn.Value
            If blnRoundMilliSecValOnMicroseconds Then
                ' "ffffff" writes six fractional digits; characters 4 to 6 are the microseconds
                ' within the current millisecond, e.g. .123501 gives 501. The seventh tick digit
                ' is ignored.
                Dim strMic As String = dtm.ToString("ffffff")
                intMicroSeconds = Integer.Parse(strMic.Substring(3, 3))
            End If

            ' Truncates to whole milliseconds through the string. The rounding is applied
            ' afterwards from the digits saved above.
            dtm = Convert.ToDateTime(dtm.ToString("yyyy-MM-ddTHH:mm:ss.fff"))
            'Auf die Millisekunde aufrunden, wenn > halbe Millisekunde
            If blnRoundMilliSecValOnMicroseconds Then
                ' Strictly greater than 500, unlike the >= used at the other levels: .123501
                ' becomes .124, while .123500 stays .123.
                If intMicroSeconds > 500 Then
                    dtm = dtm.AddMilliseconds(1)
                End If
            End If

            Return dtm

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gibt das aktuelle Datum mit Uhrzeit gemäß des angegebenen Formats als String aus.
    ''' </summary>
    ''' <param name="strFormat"></param>
    ''' <returns></returns>
    <ComVisible(False)>
    <DebuggerStepThrough>
    Public Overloads Shared Function GetDateTimeNowAsString(Optional strFormat As String = "yyyy-MM-ddTHH:mm:ss.fff") As String
        Try
            ' A single-letter format is read as a standard format, e.g. "d" gives the culture's
            ' short date.
            Return DateTime.Now().ToString(strFormat)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return "$ERROR$"
        End Try
    End Function
    ''' <summary>
    ''' Gibt das aktuelle Datum mit Uhrzeit gemäß des angegebenen Formats als String aus.
    ''' Für COM-Transparency zwecks Verwendung in VBScript (sprich: Late-Binding-Clients)
    ''' </summary>
    ''' <param name="strFormat"></param>
    ''' <returns></returns>
    <ComVisible(True)>
    <DebuggerStepThrough>
    Public Function GetDateTimeNowAsStringCOM(Optional strFormat As String = "yyyy-MM-ddTHH:mm:ss.fff") As String
        ' Instance twin of GetDateTimeNowAsString for late-binding clients; both must keep the
        ' same default format.
        Try
            Return DateTime.Now().ToString(strFormat)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return "$ERROR$"
        End Try
    End Function


    ''' <summary>
    ''' Prüft, ob ein Datum in der Vergangenheit liegt. Basis ist die aktuelle Uhrzeit
    ''' (Sekunden und Millisekunden bleiben unberücksichtigt).
    ''' </summary>
    ''' <param name="vDate">zu Prüfendes Datum</param>
    ''' <param name="vRefDate">Optionales Vergleichsdatum, Vorgabe ist die aktuelle MINUTE (GetDateTimeOnMinute)</param>
    ''' <returns></returns>
    Public Shared Function ConfirmDateInPast(ByVal vDate As DateTime, Optional ByVal vRefDate As Nullable(Of DateTime) = Nothing) As Boolean
        If vRefDate Is Nothing Then
            ' The reference is the current time on the minute, rounded by seconds.
            vRefDate = GetDateTimeOnMinute()
        End If

        ' A date at or after the reference needs no question and returns True. Only an earlier
        ' date asks.
        If vDate >= vRefDate Then
            Return True
        Else
            ' DefaultButton2 makes "No" the default, so Enter rejects the past date; only "Yes"
            ' accepts it.
            Dim ret As MsgBoxResult = MsgBox("Das Datum (" & vDate.ToString & ") liegt in der Vergangenheit!" & vbNewLine & "Ist die Eingabe dennoch korrekt?",
                                             MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)

            If ret = MsgBoxResult.No Then 'Nein - nicht korrekt --> korrigieren!
                Return False
            Else
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Normalisiert eine Datumsangabe auf die angegebene Präzision, damit Werte unabhängig von
    ''' feineren Anteilen (Sekunden, Millisekunden usw.) verglichen werden können.
    ''' </summary>
    ''' <param name="vDate"></param>
    ''' <param name="vPrecision"></param>
    ''' <returns></returns>
    ''' <remarks>Unterstützt werden OnDay, OnHour, OnMinute, OnSecond und OnMillisecond.</remarks>
    Public Shared Function NormalizeDateValue(ByVal vDate As DateTime?,
                                              Optional ByRef vPrecision As clsDateTime.DateTimeNowPrecisionEnum = clsDateTime.DateTimeNowPrecisionEnum.OnSecond) As DateTime?
        Dim myFormatString As String = ""
        If vDate IsNot Nothing Then
            Select Case vPrecision
                Case clsDateTime.DateTimeNowPrecisionEnum.OnMillisecond
                    myFormatString = clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateWithTimeOnMillisecondInternat)
                Case clsDateTime.DateTimeNowPrecisionEnum.OnSecond
                    myFormatString = clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateWithTimeOnSecondInternat)
                Case clsDateTime.DateTimeNowPrecisionEnum.OnMinute
                    myFormatString = clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateWithTimeOnMinuteInternat)
                Case clsDateTime.DateTimeNowPrecisionEnum.OnHour
                    myFormatString = clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateWithTimeOnHourInternat)
                Case clsDateTime.DateTimeNowPrecisionEnum.OnDay
                    myFormatString = clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateOnlyInternat)
                Case Else
                    ' Only day to millisecond are supported; OnYear, OnMonth and OnMaxMaxPrecision
                    ' end here.
                    Throw New Exception("Die übergebenen Präzisionsangabe für Datum/Zeit wird in dieser Methode nicht unterstützt!")
            End Select

            ' Formatting and reparsing with the current culture strips the finer parts without
            ' rounding. A formatting failure comes back as "$ERROR$", which does not parse, so
            ' this line then throws after the error has already been shown.
            Return Convert.ToDateTime(clsDateTime.FormatDateTimeIXLARO(vDate, myFormatString))
        Else
            Return vDate
        End If

    End Function

#Region "Default Time-Period Funktionalitäten (Monat.Quartal, nächst- oder vorhergehende Werktage)"
    ''' <summary>
    ''' Liefert das Datum des ersten Tages des angegebenen Monats zurück. Monat und Jahr sind optional. Sind die Parameter 0, 
    ''' so wird der Monat oder das Jahr des aktuellen Datums verwendet.
    ''' </summary>
    ''' <param name="vMonth">Monat, der bestimmt werden soll (1 bis 12). Als Vorgabe wird der aktuelle Monat verwendet, wenn 0 oder nichts übergeben wird.</param>
    ''' <param name="vYear">Jahr, für das kalkuliert werden soll. Als Vorgabe wird das aktuelle Jahr verwendet, wenn 0 oder nichts übergeben wird.</param>
    ''' <returns>Nullable(of DateTime)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFirstDayOfMonth(Optional ByVal vMonth As Integer = 0, Optional ByVal vYear As Integer = 0) As Nullable(Of DateTime)
        Try
            ' 0 means the current month or year. A month outside 1 to 12 makes the constructor
            ' throw, which is shown and turns into Nothing.
            If vMonth = 0 Then vMonth = Month(Today)
            If vYear = 0 Then vYear = Year(Today)

            Return New Date(vYear, vMonth, 1)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Liefert den ersten Tag des gewünschten Vierteljahres für das angegebene Jahr
    ''' </summary>
    ''' <param name="intYear"></param>
    ''' <param name="intQuarter"></param>
    ''' <param name="dtmRetOnError"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFirstDayOfQuarter(intYear As Integer, intQuarter As Integer, Optional dtmRetOnError As DateTime = Nothing) As DateTime
        ' Quarters outside 1 to 4 return dtmRetOnError, which defaults to DateTime.MinValue. An
        ' invalid year throws instead, since nothing here catches it.
        If (intQuarter < 1) OrElse (intQuarter > 4) Then
            Return dtmRetOnError

        Else
            ' Maps quarter to first month: 1 → 1, 2 → 4, 3 → 7, 4 → 10.
            Dim intMonth As Integer = ((intQuarter - 1) * 3) + 1
            Return New DateTime(intYear, intMonth, 1)

        End If
    End Function
    ''' <summary>
    ''' Instance wrapper so COM clients can reach the Shared function, with the same arguments and
    ''' results.
    ''' </summary>
    Public Function GetFirstDayOfQuarterCOM(intYear As Integer, intQuarter As Integer, Optional dtmRetOnError As DateTime = Nothing) As DateTime
        Return GetFirstDayOfQuarter(intYear, intQuarter, dtmRetOnError)
    End Function

    ''' <summary>
    ''' Liefert den letzten Tag des angegebenen Vierteljahrs aus dem übergebenen Jahr
    ''' </summary>
    ''' <param name="intYear"></param>
    ''' <param name="intQuarter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLastDayOfQuarter(intYear As Integer, intQuarter As Integer, Optional ByVal strSetTimeOfDay As String = "23:59:59", Optional dtmRetOnError As DateTime = Nothing) As DateTime
        If (intQuarter < 1) OrElse (intQuarter > 4) Then
            Return dtmRetOnError

        Else
            Dim intMonth As Integer = ((intQuarter - 1) * 3) + 1
            Dim dtm As DateTime = New DateTime(intYear, intMonth, 1)
            ' The first day of the next quarter minus one day, e.g. Q1 2024: 1 April minus one day
            ' = 31 March.
            dtm = dtm.AddMonths(3)

            Dim ret As DateTime = dtm.AddDays(-1)

            If Not String.IsNullOrEmpty(strSetTimeOfDay) Then
                ' The date is rebuilt from text and parsed with the current culture. "23:59:59"
                ' leaves milliseconds at zero, so later times within that last second lie after
                ' the result. An empty string keeps midnight; an unparsable one throws.
                ret = DateTime.Parse(ret.ToString("yyyy-MM-dd") & " " & strSetTimeOfDay)
            End If

            Return ret

        End If
    End Function
    Public Function GetLastDayOfQuarterCOM(intYear As Integer, intQuarter As Integer, Optional ByVal strSetTimeOfDay As String = "23:59:59", Optional dtmRetOnError As DateTime = Nothing) As DateTime
        Return GetLastDayOfQuarter(intYear, intQuarter, strSetTimeOfDay, dtmRetOnError)
    End Function
    ''' <summary>
    ''' Liefert den letzten Tag des angegebenen Monats zurück. Monat und Jahr sind optional. Sind die Parameter 0, so
    ''' wird der Monat oder das Jahr des aktuellen Datums verwendet.
    ''' </summary>
    ''' <param name="vMonth">Monat, der bestimmt werden soll (1 bis 12). Als Vorgabe wird der aktuelle Monat verwendet, wenn 0 oder nichts übergeben wird.</param>
    ''' <param name="vYear">Jahr, für das kalkuliert werden soll. Als Vorgabe wird das aktuelle Jahr verwendet, wenn 0 oder nichts übergeben wird.</param>
    ''' <returns>Nullable(of DateTime)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetLastDayOfMonth(Optional ByVal vMonth As Integer = 0, Optional ByVal vYear As Integer = 0) As Nullable(Of DateTime)
        Try
            If vMonth = 0 Then vMonth = Month(Today)
            If vYear = 0 Then vYear = Year(Today)

            Dim myDate As New Date(vYear, vMonth, 1)
            ' The first of the next month minus one day covers month lengths and leap years:
            ' February 2024 gives 29 February.
            myDate = myDate.AddMonths(1)
            Return myDate.AddDays(-1)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.LogAndShow, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Liefert den nächsten Arbeitstag (Mo-Fr) ausgehend vom übergebenen Datum. Feiertage sind hier nicht berücksichtigt.
    ''' Bei Abweichungen ist das Rückgabedatum hinterher entsprechend anzupassen.
    ''' 
    ''' Rückgabe ist ausgehend vom Referenzdatum plus der Mindestanzahl an Tagen der nächste Arbeitstag;
    ''' fällt dieser auf einen Sonntag (bzw. Samstag), wird der nächste folgende Arbeitstag geliefert.
    ''' </summary>
    ''' <param name="dtmRefDate">Referenzdatum, für das der nächste Werktag errechnet werden soll</param>
    ''' <param name="intDaysForwardMin">Anzahl an Tagen, um die das Rückgabedatum mindestens größer als das Bezugsdatum sein muss. 1 = Folgetag Minimum</param>
    ''' <param name="blnSaturdayIsWorkday">Flag: Mo-Fr sind normalerweise Arbeitstage. Soll auch der Sa zurückgegeben werden können, ist dieses Flag zu setzen.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextWorkday(ByVal dtmRefDate As DateTime, Optional ByVal intDaysForwardMin As Integer = 1, Optional ByVal blnSaturdayIsWorkday As Boolean = False) As DateTime
        ' The minimum offset is applied first, then weekend days are skipped forward; with 0 the
        ' reference date itself can come back. The time of day is kept. Friday plus 1 gives
        ' Monday.
        Dim dtm As DateTime = dtmRefDate.AddDays(intDaysForwardMin)

        Do
            If dtm.DayOfWeek = DayOfWeek.Sunday OrElse (dtm.DayOfWeek = DayOfWeek.Saturday And Not blnSaturdayIsWorkday) Then
                'Wochentag, der nicht arbeitstäglich ist --- SKIP
                dtm = dtm.AddDays(1)
            Else
                Exit Do
            End If
        Loop
        Return dtm

    End Function
    ''' <summary>
    ''' Liefert den vorhergehenden Arbeitstag (Mo-Fr) ausgehend vom übergebenen Datum. Feiertage sind hier nicht berücksichtigt.
    ''' Bei Abweichungen ist das Rückgabedatum hinterher entsprechend anzupassen.
    ''' 
    ''' Rückgabe ist ausgehend vom Referenzdatum plus der (negativen) Anzahl an Tagen der vorhergehende Arbeitstag;
    ''' fällt dieser auf einen Sonntag (bzw. Samstag), wird der davor liegende Arbeitstag geliefert.
    ''' </summary>
    ''' <param name="dtmRefDate">Referenzdatum, für das der vorhergehende Werktag errechnet werden soll</param>
    ''' <param name="intDaysBackwardMin">Anzahl an Tagen (negativ), um die zurückgegangen wird. -1 = Vortag</param>
    ''' <param name="blnSaturdayIsWorkday">Flag: Mo-Fr sind normalerweise Arbeitstage. Soll auch der Sa zurückgegeben werden können, ist dieses Flag zu setzen.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPreviousWorkday(ByVal dtmRefDate As DateTime, Optional ByVal intDaysBackwardMin As Integer = -1,
                                       Optional ByVal blnSaturdayIsWorkday As Boolean = False) As DateTime
        ' Monday minus 1 goes Sunday, Saturday, Friday. The skip always runs backward, whatever
        ' the sign of the offset.
        Dim dtm As DateTime = dtmRefDate.AddDays(intDaysBackwardMin)

        Do
            If dtm.DayOfWeek = DayOfWeek.Sunday OrElse (dtm.DayOfWeek = DayOfWeek.Saturday And Not blnSaturdayIsWorkday) Then
                'Wochentag, der nicht arbeitstäglich ist --- SKIP
                dtm = dtm.AddDays(-1)
            Else
                Exit Do
            End If
        Loop
        Return dtm

    End Function
    ''' <summary>
    ''' Liefert das nächste Tagesdatum des angegebenen Wochentags nach dem Referenzdatum
    ''' </summary>
    ''' <param name="dtmRefDate"></param>
    ''' <param name="w"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDateOfNextWeekday(ByVal dtmRefDate As DateTime, ByVal w As System.DayOfWeek) As DateTime
        ' Starts on the following day, so the same weekday as the reference gives the date one
        ' week later. The loop takes at most seven steps.
        Dim dtm As DateTime = dtmRefDate.AddDays(1)
        Do Until dtm.DayOfWeek = w
            dtm = dtm.AddDays(1)
        Loop

        Return dtm

    End Function
    ''' <summary>
    ''' Liefert das Tagesdatum des letzten Vorkommens des angegebenen Wochentags vor dem Referenzdatum
    ''' </summary>
    ''' <param name="dtmRefDate"></param>
    ''' <param name="w"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDateOfPreviousWeekday(ByVal dtmRefDate As DateTime, ByVal w As System.DayOfWeek) As DateTime
        ' Starts on the previous day, so the same weekday as the reference gives the date one week
        ' earlier.
        Dim dtm As DateTime = dtmRefDate.AddDays(-1)
        Do Until dtm.DayOfWeek = w
            dtm = dtm.AddDays(-1)
        Loop

        Return dtm

    End Function
#End Region

    ''' <summary>
    ''' Liefert das Minimum der Daten date1 und date2 zurück.
    ''' </summary>
    ''' <param name="date1"></param>
    ''' <param name="date2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMinDate(ByVal date1 As DateTime, ByVal date2 As DateTime) As DateTime
        ' On equal values date1 is returned; GetMaxDate does the same.
        If date1 > date2 Then
            Return date2
        Else
            Return date1
        End If
    End Function

    ''' <summary>
    ''' Liefert das Maximum der Daten date1 und date2 zurück.
    ''' </summary>
    ''' <param name="date1"></param>
    ''' <param name="date2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMaxDate(ByVal date1 As DateTime, ByVal date2 As DateTime) As DateTime
        If date1 < date2 Then
            Return date2
        Else
            Return date1
        End If
    End Function

#Region "Meist noch deprecated Funktionalitäten"

    ''' <summary>
    ''' Prüft, ob DateTimeToCheck Nothing ist oder einem der Minimalwerte (Framework- oder VBA-MinDate) bzw. dem optional
    ''' angegebenen Wert OrIsThisValue entspricht. Ist dtmSetToValueIfTrue angegeben, wird DateTimeToCheck in diesem Fall
    ''' auf diesen Wert gesetzt.
    ''' </summary>
    ''' <param name="dtmDateTimeToCheck">DateTime to be checked - received ByRef; set to dtmSetToValueIfTrue if the check
    ''' returns True and dtmSetToValueIfTrue is provided.</param>
    ''' <param name="blnCheckNetMinValue">Flag. Shall the function check DateTimeToCheck for DateTime.MinValue?</param>
    ''' <param name="blnCheckVbaMinValue">Flag. Shall the function check DateTimeToCheck for conDateTimeMinValueVBA?</param>
    ''' <param name="dtmOrIsThisValue">OPTIONAL PARAM: A DateTime value. If provided and DateTimeToCheck matches it,
    ''' the function returns True.</param>
    ''' <param name="dtmSetToValueIfTrue">OPTIONAL PARAM: Value assigned to DateTimeToCheck if the function returns True.</param>
    Public Shared Function DateTimeIsSpecValueOrNothing(ByRef dtmDateTimeToCheck As DateTime?, Optional ByVal blnCheckNetMinValue As Boolean = True, Optional ByVal blnCheckVbaMinValue As Boolean = True, Optional dtmOrIsThisValue As DateTime? = Nothing, Optional dtmSetToValueIfTrue As DateTime? = Nothing) As Boolean
        ' The function name serves as the result variable. Each later check runs only while no
        ' earlier one has matched.
        DateTimeIsSpecValueOrNothing = False

        If dtmDateTimeToCheck IsNot Nothing Then
            If blnCheckNetMinValue Then
                If (dtmDateTimeToCheck.Equals(DateTime.MinValue)) Then
                    DateTimeIsSpecValueOrNothing = True
                End If
            End If

            If (Not DateTimeIsSpecValueOrNothing) AndAlso (blnCheckVbaMinValue) Then
                If (dtmDateTimeToCheck.Equals(clsDateTime.conDateTimeMinValueVBA)) Then
                    DateTimeIsSpecValueOrNothing = True
                End If
            End If

            If (Not DateTimeIsSpecValueOrNothing) AndAlso (dtmOrIsThisValue IsNot Nothing) Then
                If (dtmDateTimeToCheck.Equals(dtmOrIsThisValue)) Then
                    DateTimeIsSpecValueOrNothing = True
                End If
            End If

        Else
            ' Nothing counts as a match, whatever the flags.
            DateTimeIsSpecValueOrNothing = True

        End If

        ' Only on a match with a replacement given is the caller's ByRef variable overwritten.
        If (DateTimeIsSpecValueOrNothing) AndAlso (dtmSetToValueIfTrue IsNot Nothing) Then
            dtmDateTimeToCheck = dtmSetToValueIfTrue
        End If
    End Function

    ''' <summary>
    ''' Getting the difference of two date-values - with or without signum.
    ''' </summary>
    ''' <param name="dtm1">Date1</param>
    ''' <param name="dtm2">Date2</param>
    ''' <param name="strFormat">Optional: Format of returned difference 
    ''' (default: empty, then e.g. "1d 2h 3min 4s")</param>
    ''' <param name="blnIgnoreSgn">Flag. Ignore the signum? (Optional, default = false)</param>
    ''' <param name="blnShowMilliseconds">Flag. If showMilliseconds (only out if milliseconds datapart not empty)</param>
    Public Shared Function GetDateDiffString(ByVal dtm1 As DateTime, ByVal dtm2 As DateTime, Optional strFormat As String = "",
                                             Optional ByVal blnIgnoreSgn As Boolean = False, Optional ByVal blnShowMilliseconds As Boolean = False) As String

        ' The order matters: the result is dtm2 minus dtm1, so a later dtm2 gives a positive
        ' difference.
        Dim diff As TimeSpan = dtm2 - dtm1
        Dim writtenDiff As String = ""
        ' A TimeSpan differs from its Duration only when it is negative, i.e. when dtm2 lies
        ' before dtm1. Only then is a "-" prefixed. The formats below always receive the absolute
        ' value.
        If (Not blnIgnoreSgn) AndAlso (Not diff.Equals(diff.Duration)) Then
            writtenDiff = "-"
        End If
        diff = diff.Duration

        ' A format of only blanks counts as empty and is replaced by the generated one.
        If (String.IsNullOrEmpty(strFormat.Trim)) Then
            If (diff.Days <> 0) Then
                ' Every literal in a TimeSpan custom format must be escaped, the space included.
                ' Zero parts are left out: 1 day 2 h 3 min 4 s gives "1d 2h 3min 4s", and 2 h 0
                ' min 5 s gives "2h 5s". "d" prints the whole day count, so 40 days show as "40d".
                strFormat = "d\d\ "
            End If

            If (diff.Hours <> 0) Then
                strFormat &= "h\h\ "
            End If

            If (diff.Minutes <> 0) Then
                strFormat &= "m\m\i\n\ "
            End If

            If (diff.Seconds <> 0) Then
                strFormat &= "s\s\ "
            End If

            If (blnShowMilliseconds) AndAlso (diff.Milliseconds <> 0) Then
                strFormat &= "fff\m\s"
            End If

            'Abschließende Leerzeichen/Escape-Zeichen entfernen
            strFormat = strFormat.TrimEnd(" "c, "\"c)

            ' TrimEnd drops the trailing escaped space together with its backslash, because a lone
            ' trailing backslash would make TimeSpan.ToString throw. When no part is written
            ' (equal dates, or under one second without milliseconds shown), the format stays
            ' empty and TimeSpan.ToString uses its constant format, e.g. "00:00:00".
            Return writtenDiff & diff.ToString(strFormat)

        Else
            ' A caller's format is applied to the absolute value and must follow the TimeSpan
            ' custom format rules. An invalid one throws, since nothing here catches it.
            Return writtenDiff & diff.ToString(strFormat)

        End If

    End Function

    ''' <summary>
    ''' Getting the difference of two date-values - with or without signum.
    ''' Für COM-Transparency zwecks Verwendung in VBScript (sprich: Late-Binding-Clients)
    ''' </summary>
    ''' <param name="dtm1">Date1</param>
    ''' <param name="dtm2">Date2</param>
    ''' <param name="strFormat">Optional: Format of returned difference 
    ''' (default: empty, then e.g. "1d 2h 3min 4s")</param>
    ''' <param name="blnIgnoreSgn">Flag. Ignore the signum? (Optional, default = false)</param>
    ''' <param name="blnShowMilliseconds">Flag. If showMilliseconds (only out if milliseconds datapart not empty)</param>
    Public Function GetDateDiffStringCOM(ByVal dtm1 As DateTime, ByVal dtm2 As DateTime, Optional strFormat As String = "",
                                         Optional ByVal blnIgnoreSgn As Boolean = False, Optional ByVal blnShowMilliseconds As Boolean = False) As String
        Return clsDateTime.GetDateDiffString(dtm1, dtm2, strFormat, blnIgnoreSgn, blnShowMilliseconds)
    End Function

    ''' <summary>
    ''' Blendet den Datum/Zeit-Dialog modal ein --- liefert das gewählte Datum oder (bei
    ''' Abbruch) dtmRetOnCancel zurück
    ''' </summary>
    ''' <param name="dtmDefault">Der vorbelegte Wert. Ist der Wert nicht angegeben (conDateTimeMinValueVBA), wird die aktuelle Uhrzeit genommen.</param>
    ''' <param name="strHeadline">Optionaler String: Überschrift</param>
    ''' <param name="strInfo">Optionale Info, wird unter der Überschrift angezeigt.</param>
    ''' <param name="strCaption">Optionaler Fenstertitel</param>
    ''' <param name="dtmMinVal">Minimal wählbarer Wert</param>
    ''' <param name="dtmMaxVal">Maximal wählbarer Wert</param>
    ''' <param name="strDateTimeFormat">Formatstring für die Anzeige. Ist er leer, gilt DateTimeFormatEnum.DateWithTimeOnMinuteGerman</param>
    ''' <param name="blnRetDateWithoutTime">Flag: Wird hier true übergeben, wird das Datum OHNE Zeitangabe zurückgegeben.</param>
    ''' <param name="dtmRetOnCancel">Optionaler Parameter. Das Datum, das zurückgegeben wird, wenn der Dialog abgebrochen wird.</param>
    ''' <param name="blnRet_DlgCancelled">Optionaler ByRef-Parameter. Wird auf True gesetzt, wenn der Dialog abgebrochen wurde.</param>
    ''' <returns>Gewähltes Datum oder dtmRetOnCancel; blnRet_DlgCancelled = true, wenn abgebrochen</returns>
    Public Function GetDateTimeFromDlg(Optional dtmDefault As DateTime = conDateTimeMinValueVBA,
                                       Optional strHeadline As String = "",
                                       Optional strInfo As String = "",
                                       Optional strCaption As String = "",
                                       Optional dtmMinVal As DateTime = conDateTimeMinValueVBA,
                                       Optional dtmMaxVal As DateTime = conDateTimeMaxValueDateTimePicker,
                                       Optional strDateTimeFormat As String = "dd.MM.yyyy (HH:mm)",
                                       Optional blnRetDateWithoutTime As Boolean = False,
                                       Optional dtmRetOnCancel As DateTime = conDateTimeMinValueVBA,
                                       Optional ByRef blnRet_DlgCancelled As Boolean = False) As DateTime

        Dim objRet As DialogResult = DialogResult.Cancel

        Dim objDlg As New frmGetDateDlg

        ' The VBA minimum doubles as "not given", so 30.12.1899 itself cannot be preset. The
        ' default then becomes the current time on the minute, rounded by seconds.
        If dtmDefault = conDateTimeMinValueVBA Then
            dtmDefault = GetDateTimeOnMinute()
        End If

        objDlg.DftVal = dtmDefault
        ' RetVal starts out as the cancel value; only the OK branch below reads it back.
        objDlg.RetVal = dtmRetOnCancel

        'Standard-Formulierung zuweisen
        If String.IsNullOrEmpty(strHeadline) Then
            strHeadline = "Datum / Zeit auswählen"
        End If
        objDlg.lblHeadline.Text = strHeadline

        If String.IsNullOrEmpty(strInfo) Then
            strInfo = ""
        End If
        objDlg.lblInfo.Text = strInfo

        If String.IsNullOrEmpty(strCaption) Then
            strCaption = "Datum - / Zeit - Dialog"
        End If
        objDlg.Text = strCaption


        If String.IsNullOrEmpty(strDateTimeFormat) Then
            strDateTimeFormat = GetDateFormatString(DateTimeFormatEnum.DateWithTimeOnMinuteGerman)
        End If
        objDlg.DateTimeFormat = strDateTimeFormat


        'Set Min/Max-Values
        objDlg.MinVal = dtmMinVal
        objDlg.MaxVal = dtmMaxVal

        objRet = objDlg.ShowDialog()

        ' Anything other than OK, including closing the window, is treated as cancel.
        If (objDlg.DialogResult = DialogResult.OK) Then
            blnRet_DlgCancelled = False
            If (Not blnRetDateWithoutTime) Then
                Return objDlg.RetVal
            Else
                Return objDlg.RetVal.Date
            End If
        Else
            blnRet_DlgCancelled = True
            Return dtmRetOnCancel
        End If

    End Function

#End Region

End Class '  clsDateTime
