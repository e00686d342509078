Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports System.Text
Imports System.Transactions
Imports TeldaRix.clsEnums

Partial Public Class clsDataSQLTools

    ''' <summary>
    ''' Übernimmt IM FEHLERFALL -1
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="intDBSysID"></param>
    ''' <param name="strPrimKeyFldName"></param>
    ''' <param name="objPrimKeyVal"></param>
    ''' <param name="blnUsePrimKeyCrit"></param>
    ''' <param name="intFldNamesAndValuesCritCount"></param>
    ''' <param name="blnUseMoreCrit"></param>
    ''' <param name="blnMoreCritOperatorsGiven"></param>
    ''' <param name="objFldNamesAndValuesForCrit"></param>
    ''' <param name="objMoreCritParamNamesAndValues"></param>
    ''' <param name="blnError"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FillCritStringParameters(ByVal cmd As System.Data.Common.DbCommand, ByRef intDBSysID As DBSysEnum,
                                                    ByRef strPrimKeyFldName As String,
                                                    ByVal objPrimKeyVal As Object,
                                                    ByRef blnUsePrimKeyCrit As Boolean,
                                                    ByRef intFldNamesAndValuesCritCount As Integer,
                                                    ByRef blnUseMoreCrit As Boolean,
                                                    ByRef blnMoreCritOperatorsGiven As Boolean,
                                                    ByVal objFldNamesAndValuesForCrit() As Object,
                                                    ByVal objMoreCritParamNamesAndValues() As Object,
                                                    ByRef blnError As Boolean) As Integer
        Dim parAdd As System.Data.Common.DbParameter = Nothing
        Dim seq As Integer = 0
        Dim sqlParamCount As Integer = 0
        Try
            'Parameter-Werte für den PrimKeyValue-Crit füllen
            If blnUsePrimKeyCrit Then
                ' Runs only when BuildCritString reported a key criterion through the shared flag,
                ' so the parameters always follow the decisions made for the text.
                parAdd = cmd.CreateParameter
                parAdd.ParameterName = conPrimKeyValParamName
                parAdd.SourceColumn = strPrimKeyFldName
                'Falls Datenbank MS-Access und Wert vom DataType Date ist, dann auf Sekunden begrenzen!
                'Grund dafür ist, daß Millisekunden in MS-Access eh nicht gespeichert werden und so ein Vergleich von Datum-Feldern, die aus
                '.Net mit Milliseknden kommen mit Access-Feldern (ohne diese) immer False ergeben würde
                If intDBSysID = DBSysEnum.MSAccess AndAlso objPrimKeyVal.GetType Is GetType(System.DateTime) AndAlso Not objPrimKeyVal Is DBNull.Value Then
                    parAdd.Value = clsDateTime.LimitDateTimeOnSeconds(CType(objPrimKeyVal, DateTime?), True, Nothing)
                Else
                    parAdd.Value = clsNullAndNothing.Nothing2DBNull(objPrimKeyVal)
                End If

                ' A null key value adds no parameter and is not counted, so the criterion text
                ' must not reference the key placeholder in that case.
                If parAdd.Value Is DBNull.Value Then
                    'Bei Datenbank-NULL wird der Parameter NICHT angehängt und gezählt!
                Else
                    cmd.Parameters.Add(parAdd)
                    sqlParamCount += 1
                End If
            End If

            'Parameter-Werte für die einzelnen Felder füllen
            'Eingabe kann z.Bsp.so aussehen: "GefahrenklasseID", intGefahrenklasseID, "Kennung", strKennung, ["NurPruefpflichtpunkte",False]
            '(dieses letzte Feld sind technische Parameter, die auch noch dabei sind)
            '-> Es handelt sich immer um Name/Wert-Paare- unterschieden werden diese nach geradzahligen bzw. ungeradzahligen Indizes im Array
            '- weshalb es auch immer gerade sein muss!! (sonst ist ein Name ohne Value da)
            Dim intAddOrderCritIncrement As Integer = CInt(IIf(blnMoreCritOperatorsGiven, 3, 2))
            seq = 0
            If intFldNamesAndValuesCritCount > 0 Then
                ' With operators given, the array holds triples of name, value and operator, and
                ' only the first two of each triple are read here. A trailing name without a value
                ' makes i + 1 run past the end, and the method then returns -1.
                For i As Integer = 0 To objFldNamesAndValuesForCrit.Length - 1 Step intAddOrderCritIncrement
                    ' seq counts every pair, including pairs skipped for a null value, so each
                    ' parameter number is the pair's position. For example, the third pair yields
                    ' "@Kennung_CritVal_3" even when the second pair was skipped.
                    seq += 1
                    Dim strFieldName As String = CStr(objFldNamesAndValuesForCrit(i))
                    Dim objFieldValue As Object = clsNullAndNothing.Nothing2DBNull(objFldNamesAndValuesForCrit(i + 1))
                    'NUR wenn das Kriterien-Feld nicht "Nothing" ist, den entsprechenden Kriterien-Parameter hinzufügen
                    'Hinweis: Wenn blnAddOrderCrit=True und dann nur dieser Kriterien-Wert Nothing sein sollte
                    '...sollte-müssen natürlich auch Wert übergeben werden, da sonst die beiden Wert im Array später nicht in Eintkang sind!!!
                    If objFieldValue Is DBNull.Value Then
                        'Bei Datenbank-NULL wird der Parameter NICHT angehängt und gezählt!
                    Else
                        parAdd = cmd.CreateParameter
                        parAdd.ParameterName = "@" & strFieldName & "_CritVal_" & seq.ToString
                        parAdd.SourceColumn = strFieldName
                        'Falls Datenbank MS-Access und Wert vom DataType Date ist, dann auf Sekunden begrenzen!
                        'Grund dafür ist, daß Millisekunden in MS-Access eh nicht gespeichert werden und so ein Vergleich von Datum-Feldern, die aus
                        '.Net mit Milliseknden kommen mit Access-Feldern (ohne diese) immer False ergeben würde
                        If intDBSysID = DBSysEnum.MSAccess AndAlso objFieldValue.GetType Is GetType(System.DateTime) AndAlso Not objFieldValue Is DBNull.Value Then
                            parAdd.Value = clsDateTime.LimitDateTimeOnSeconds(CType(objFieldValue, DateTime?), True, Nothing)
                        Else
                            parAdd.Value = objFieldValue
                        End If
                        cmd.Parameters.Add(parAdd)
                        sqlParamCount += 1
                    End If
                Next
            End If
            'Parameter-Werte für die "optionalen" weiteren Kriterien-Felder füllen, die nicht dieses festen
            'Kriterien-Format haben müssen...und nicht nach dem OrderBy-Format ausgewertet werden müssen
            'Eingabe kann z.Bsp.so aussehen: "GefahrenklasseID", intGefahrenklasseID, "Kennung", strKennung
            '-> Es handelt sich immer um Name-Wert-Paare.
            '   Anzahl der Werte im Array ist immer gerade- für jeden Namen genau 1 Value!
            If blnUseMoreCrit Then
                If Not objMoreCritParamNamesAndValues Is Nothing AndAlso objMoreCritParamNamesAndValues.Length > 0 Then
                    ' Names are used exactly as given, so each must carry the "@" prefix used in
                    ' strMoreCrit. Unlike field criteria, null values here are still added as
                    ' DBNull and counted.
                    For i As Integer = 0 To objMoreCritParamNamesAndValues.Length - 1 Step 2
                        Dim strFieldName As String = CStr(objMoreCritParamNamesAndValues(i))
                        Dim objFieldValue As Object = clsNullAndNothing.Nothing2DBNull(objMoreCritParamNamesAndValues(i + 1))

                        parAdd = cmd.CreateParameter
                        parAdd.ParameterName = strFieldName
                        'Falls Datenbank MS-Access und Wert vom DataType Date ist, dann auf Sekunden begrenzen!
                        'Grund dafür ist, daß Millisekunden in MS-Access eh nicht gespeichert werden und so ein Vergleich von Datum-Feldern, die aus
                        '.Net mit Milliseknden kommen mit Access-Feldern (ohne diese) immer False ergeben würde
                        If intDBSysID = DBSysEnum.MSAccess AndAlso objFieldValue.GetType Is GetType(System.DateTime) AndAlso Not objFieldValue Is DBNull.Value Then
                            parAdd.Value = clsDateTime.LimitDateTimeOnSeconds(CType(objFieldValue, DateTime?), True, Nothing)
                        Else
                            parAdd.Value = objFieldValue
                        End If
                        cmd.Parameters.Add(parAdd)
                        sqlParamCount += 1
                    Next
                End If
            End If

            ' This is the number of parameters actually added. Null key and null field-criterion
            ' values are left out of the count.
            Return sqlParamCount
        Catch ex As Exception
            ' blnError is set so the calling update or delete throws and runs nothing. -1 alone
            ' would not stop them.
            blnError = True
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try
    End Function


#Region "DB-Update-Edit-Function"

    ''' <summary>
    ''' Diese Function nimmt für den Update-Befehl eine Connection als Parameter entgegen
    ''' ...um das Offnen und Ausführen des Update-Commands UND DAS SCHLIESSEN DES CNN-OPEN RETVALS ZURÜCK IN DIE CONNECTION hier zusammenfassen zu können!
    ''' Er könnte zwar auch einfach nur im Code einen Command bauen und was zurückgeben. Der aufrufende Code würde auch die
    ''' Connection öffnen, dann die Update-cmd ausführen und nachher Connectionschließen, falls dies erforderlich ist.
    ''' Jedoch gibt es durch die Funktionalität des Schließens basierend auf Rückgabe des Enums des gemachten Öffnens immer
    ''' redundanten Code bei der Ausführung.
    ''' Der Code hier ist um ein paar Methodenaufrufe länger. DAFÜR MUSS DER AUFRUFER NUR NOCH DIESE FUNKTION AUFRUFEN
    '''
    ''' Übernimmt IM FEHLERFALL -1
    ''' Falls mit einer Transaktion gearbeitet wird, muss diese über den Parameter ta übergeben werden
    ''' </summary>
    ''' <param name="cnn">Die Connection</param>
    ''' <param name="objFldNamesAndValuesToSet">Array mit den Name-Value-Paaren der DB-Tabellenfelder, die verändert weredn sollen</param>
    ''' <param name="strTblName">Der Name der Tabelle</param>
    ''' <param name="strPrimKeyFldName">Achtung, hier ist nur ein Feldname angegeben!!!</param>
    ''' <param name="objPrimKeyVal"></param>
    ''' <param name="objFldNamesAndValuesForCrit">Array mit Kriterien-Names und -Values</param>
    ''' <param name="strMoreCrit">Zusätzliche Kriterien im SQL-Format (als String)</param>
    ''' <param name="objMoreCritParamNamesAndValues">Array mit Werten für die Kriterien-String-Parameter</param>
    ''' <param name="blnAllowExecWithoutCrit">If-Crit blöd, aber datensicherheitsbedingt gerechtfertig.
    ''' (Versehentliches Ändern aller Datensätze verhindern!)</param>
    ''' <returns>
    ''' Execute Non-Query Rückgabewert. Enspricht der Anzahl der geänderten Datensätze
    ''' -1 bei Error
    ''' </returns>
    ''' <remarks></remarks>
    <Runtime.InteropServices.ComVisible(False)>
    Public Overloads Shared Function UpdateRecordToDB(cnn As System.Data.Common.DbConnection, objFldNamesAndValuesToSet() As Object, strTblName As String,
                       Optional strPrimKeyFldName As String = "", Optional objPrimKeyVal As Object = Nothing,
                       Optional ByVal objFldNamesAndValuesForCrit() As Object = Nothing, Optional strMoreCrit As String = "",
                       Optional ByVal objMoreCritParamNamesAndValues As Object() = Nothing,
                       Optional ByVal blnAllowExecWithoutCrit As Boolean = False, Optional ta As System.Data.Common.DbTransaction = Nothing) As Integer
        Dim updSql As New System.Text.StringBuilder("")
        Dim intFieldNameAndValueCount As Integer
        Dim aryFieldNames() As String
        Dim arySetFieldValues() As Object
        Dim cmd As System.Data.Common.DbCommand = Nothing
        Dim intLastMissingTblIndexListID As Integer = -1
        Dim objNewValue As Object = Nothing
        'Crit. Params
        Dim blnUsePrimKeyCrit As Boolean = False
        Dim blnMoreCritOperatorsGiven As Boolean = False
        Dim intFldNamesAndValuesCritCount As Integer
        Dim blnUseMoreCrit As Boolean = False
        Dim strCritString As String = ""
        'END Crit. Params
        Dim intParamCounter As Integer = 0
        Dim intDBSysID As DBSysEnum = DBSysEnum.NotDefined
        Dim blnError As Boolean = False
        Try
            'Initialisierungs- bzw. Überprüfungsarbeiten
            'Prüfung ob Anzahl der Parameter gerade sein muss
            If objFldNamesAndValuesToSet Is Nothing OrElse objFldNamesAndValuesToSet.Length = 0 Then
                Return 0
            End If
            ' The exception is caught below, so an odd count is reported and ends as a return
            ' value of -1.
            If objFldNamesAndValuesToSet.Length Mod 2 <> 0 Then  'Ist die Anzahl der Parameter gerade?
                Throw New Exception("Die Anzahl der Parameter für die Liste der Feldnamen und deren Values muss immer eine gerade Anzahl sein, da zu jedem Feldnamen genau ein Value mit übergeben werden muss!" & vbNewLine &
                                    "Die Anzahl bei diesem Aufruf ist ungerade und beträgt " & objFldNamesAndValuesToSet.Length.ToString & ".")
            End If
            'Tabellenname angegeben?
            If String.IsNullOrEmpty(strTblName) Then
                Throw New Exception("Für einen Update-Befehl muss ein Tabellenname übergeben werden! Dieser fehlt.")
            End If

            ' The database system decides the Access date trimming, the Currency type and the
            ' row-count fallback. Connections that map to no system stop here.
            intDBSysID = GetDBSystemIDFromConnectionType(cnn)
            If intDBSysID <= 0 Then
                Throw New Exception("Aus der Connection konnte das Datenbank-System nicht abgeleitet werden- bzw. das Datenbank-System ist nicht implementiert!")
            End If

            'Kriterien-String bauen
            'Da nur der Command.Text der Updateanweisung generiert wird...funktioniert die Klammerung für weitere Kriterien und PrimaryKey
            'nicht und ich muss die Klammer für die "weiteren" Kriterien als String übergeben lassen...und setz diese bitte so, daß sie genau diesen
            'Ausdruck umfasst!!!!
            'Das Erste was hier getan wird, ist den CRIT-Teil (ohne den WHERE-Part) zu erzeugen.
            strCritString = BuildCritString(strPrimKeyFldName, objPrimKeyVal, conPrimKeyValParamName,
                                                objFldNamesAndValuesForCrit, strMoreCrit, objMoreCritParamNamesAndValues,
                                                blnMoreCritOperatorsGiven, blnUsePrimKeyCrit, intFldNamesAndValuesCritCount, blnUseMoreCrit, blnError, "1=2", False)
            If blnError Then
                Throw New Exception("Error bei der Generierung des SQL-Kriterien-Ausdrucks!" & vbNewLine &
                                    "Der Update-Command wird nicht ausgeführt.")
            End If
            'Ist das Ausführen des Commands überhaupt zulässig?
            'Hinweis: Normalerweise ist immer mindestens eine der Critbedingungen erfüllt, daher wird ein Etwaiger Fehler der durch eine
            'fehlende True-Bedingung geworfen würde, an einer anderen Stelle schon abgefangen!
            If Not blnUsePrimKeyCrit AndAlso intFldNamesAndValuesCritCount <= 0 AndAlso Not blnUseMoreCrit Then
                If Not blnAllowExecWithoutCrit Then
                    Throw New Exception("Das Ausführen der Datenbank-Update-Anweisung OHNE Angabe von Kriterien (WHERE...) ist aus Sicherheisgründen nur möglich, wenn zusätzlich der entsprechende 'Allow-Parameter' aktiv auf TRUE gesetzt wird!")
                End If
            End If

            'Da in der Firebird-(und vermutlich) auch in der Access-DB die Tabellen/Feld-Namen auch in eckige Clammern gesetzt werden müssen,
            'werden diese generell gesetzt!

            intFieldNameAndValueCount = CInt(objFldNamesAndValuesToSet.Length / 2)  'Anzahl der Parameter halbieren weil Name/Value-Paare
            ReDim aryFieldNames(intFieldNameAndValueCount - 1)
            'Schleife erzeugt ein Array mit den Feldnamen, die später bearbeitet (inkl @-Namen) und zugewiesen werden sollen,
            'durch inkrementieren des Indexes des Übergabe-Parameter-Arrays um 2, da dieses Name/Value-Paare enthält.
            For i As Integer = 0 To objFldNamesAndValuesToSet.Length - 1 Step 2
                Dim strValue As String = ""
                strValue = objFldNamesAndValuesToSet(i).ToString.Trim
                ' For even i, i - i/2 equals i/2, so names land at 0, 1, 2. For example, entry 4
                ' goes to slot 2.
                aryFieldNames(CInt(i - (i / 2))) = strValue
            Next
            'Schleife erzeugt ein Array mit den Values, die zugewiesen werden sollen, durch inkrementieren
            'des Indexes des Übergabe-Parameter-Arrays um 2
            ReDim arySetFieldValues(intFieldNameAndValueCount - 1)
            For i As Integer = 1 To objFldNamesAndValuesToSet.Length - 1 Step 2
                'Falls Datenbank MS-Access und Wert vom DataType Date ist, dann auf Sekunden begrenzen!
                'Grund dafür ist, daß Millisekunden in MS-Access eh nicht gespeichert werden und so ein Vergleich von Datum-Feldern, die aus
                '.Net mit Milliseknden kommen mit Access-Feldern (ohne diese) immer False ergeben würde
                If intDBSysID = DBSysEnum.MSAccess AndAlso objFldNamesAndValuesToSet(i) IsNot Nothing AndAlso
                   Not objFldNamesAndValuesToSet(i) Is DBNull.Value AndAlso
                   objFldNamesAndValuesToSet(i).GetType Is GetType(System.DateTime) Then
                    ' Odd index i maps to slot (i - 1)/2. For example, entry 5 goes to slot 2,
                    ' next to the name from entry 4.
                    arySetFieldValues(CInt((i - 1) / 2)) = clsDateTime.LimitDateTimeOnSeconds(CType(objFldNamesAndValuesToSet(i), DateTime?), True, Nothing)
                Else
                    arySetFieldValues(CInt((i - 1) / 2)) = clsNullAndNothing.Nothing2DBNull(objFldNamesAndValuesToSet(i))
                End If
            Next

            'SetString bauen
            If Not strTblName.Contains(".") Then
                updSql.Append("UPDATE [" & strTblName & "]" & " SET ")
            Else
                updSql.Append("UPDATE ")
                Dim tblQualifiers() As String = strTblName.Split("."c)
                For Each strTblPart As String In tblQualifiers
                    updSql.Append("[" & strTblPart & "]" & ".")
                Next
                ' Removes the dot appended after the last part.
                updSql.Remove(updSql.Length - 1, 1)
                updSql.Append(" SET ")
            End If
            intParamCounter = 0
            For i As Integer = 0 To aryFieldNames.Length - 1
                intParamCounter += 1
                ' The running counter keeps parameter names unique even when the same field
                ' appears twice. For example, "Menge" twice gives "@Menge_SetVal_1" and
                ' "@Menge_SetVal_2".
                updSql.Append("[" & aryFieldNames(i) & "]" & " = ").Append("@" & aryFieldNames(i) & "_SetVal_" & intParamCounter.ToString & ", ")
            Next
            ' Removes the separator appended after the last assignment.
            updSql.Remove(updSql.Length - ", ".Length, ", ".Length) 'Das letzte Komma und Leerzeichen wieder weg!
            '...und den generierten Krit-String dranhängen
            If Not String.IsNullOrEmpty(strCritString) Then
                ' WHERE is added only for a non-empty criterion string. An empty one reaches this
                ' point only when the allow flag was set.
                updSql.Append(vbNewLine & "WHERE" & vbNewLine & strCritString)
            End If

            cmd = cnn.CreateCommand()
            cmd.CommandText = updSql.ToString()
            ' SqlClient refuses to run a command on a connection with a pending transaction unless
            ' the command carries that transaction.
            If Not ta Is Nothing Then
                cmd.Transaction = ta
            End If
            'Parameter für die SET-Strings der UPDATE-Anweisung füllen
            intParamCounter = 0
            ' The counter was reset so these names repeat exactly the placeholders written into
            ' the SET text.
            For i As Integer = 0 To arySetFieldValues.Length - 1
                intParamCounter += 1
                Dim paramAdd As System.Data.Common.DbParameter = cmd.CreateParameter
                paramAdd.ParameterName = "@" & aryFieldNames(i) & "_SetVal_" & intParamCounter.ToString
                paramAdd.SourceColumn = aryFieldNames(i)
                'Bei MSAccess muss auf DataType Currency gezwungen werden
                If intDBSysID = DBSysEnum.MSAccess AndAlso arySetFieldValues(i).GetType.Equals(GetType(System.Decimal)) Then
                    paramAdd.DbType = System.Data.DbType.Currency
                End If
                paramAdd.Value = arySetFieldValues(i)
                cmd.Parameters.Add(paramAdd)
            Next
            'Parameter-Werte für die Kriterien abfüllen
            Dim intCritParamCount As Integer = FillCritStringParameters(cmd, intDBSysID, strPrimKeyFldName, objPrimKeyVal,
                                                      blnUsePrimKeyCrit, intFldNamesAndValuesCritCount, blnUseMoreCrit, blnMoreCritOperatorsGiven,
                                                      objFldNamesAndValuesForCrit, objMoreCritParamNamesAndValues, blnError)
            ' Parameters are added in the order their placeholders appear in the text: SET values
            ' first, then criteria. OleDb, used for Access, binds parameters by position and
            ' ignores their names, so changing this order would put values into the wrong
            ' placeholders.
            If blnError Then
                Throw New Exception("Error beim Füllen der Kriterien-Parameter für den Command!")
            End If
            ' OpenCnn reports whether it opened the connection. CloseCnnIfOpenedBefore uses that
            ' result so a connection the caller had open stays open.
            Dim connOpRet As CnnOpenRetEnum = OpenCnn(cnn)
            Dim ret As Integer
            Try
            ret = cmd.ExecuteNonQuery()
            ' ExecuteNonQuery gives -1 when no row count is reported, for example under SET
            ' NOCOUNT ON. For SQL Server the count is then read with @@ROWCOUNT on the same
            ' command. For other systems -1 is returned as is.
            If ret = -1 Then
                If intDBSysID = DBSysEnum.MSSQLServer Then
                    cmd.CommandText = "SELECT @@ROWCOUNT;"
                    ret = CInt(cmd.ExecuteScalar)
                End If
            End If
            Finally
                CloseCnnIfOpenedBefore(cnn, connOpRet, False)
            End Try
            Return ret 'Gibt die Anzahl der geänderten Datensätze zurück- oder -1
        Catch ex As Exception
            ' The table name is added to the message because many tables share this method.
            clsErrHandler.DisplayError(ex, "Table:" & strTblName)
            Return -1
        End Try
    End Function

    ''' <summary>
    '''Diese Function nimmt für den Update-Befehl eine Connection als Parameter entgegen und
    ''' ...um das Öffnen und Ausführen des Update-Commands UND DAS SCHLIESSEN DES CNN-OPEN RETVALS ZURÜCK IN DIE CONNECTION hier zusammenfassen zu können! 
    ''' Variante für COM (ohne Transaction-Parameter)
    ''' </summary>
    ''' <param name="cnn">Die Connection</param>
    ''' <param name="objFldNamesAndValuesToSet"></param>
    ''' <param name="strTblName">Der Name der Tabelle</param>
    ''' <param name="strPrimKeyFldName"></param>
    ''' <param name="objPrimKeyVal"></param>
    ''' <param name="objFldNamesAndValuesForCrit">Array mit Kriterien-Names und -Values</param>
    ''' <param name="strMoreCrit"></param>
    ''' <param name="objMoreCritParamNamesAndValues">Array mit Werten für die Kriterien-String-Parameter</param>
    ''' <param name="blnAllowExecWithoutCrit">If-Crit blöd, aber datensicherheitsbedingt gerechtfertig.
    ''' (Versehentliches Ändern aller Datensätze verhindern!)</param>
    ''' <returns>
    ''' Execute Non-Query Rückgabewert. Enspricht der Anzahl der geänderten Datensätze
    ''' -1 bei Error
    ''' </returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function UpdateRecordToDBCOM(cnn As System.Data.Common.DbConnection, ByRef objFldNamesAndValuesToSet() As Object, strTblName As String,
                       strPrimKeyFldName As String, objPrimKeyVal As Object,
                       ByRef objFldNamesAndValuesForCrit() As Object, strMoreCrit As String,
                       ByRef objMoreCritParamNamesAndValues As Object(),
                       Optional ByVal blnAllowExecWithoutCrit As Boolean = False) As Integer
        ' Instance wrapper so COM clients can reach the shared method. It passes no transaction,
        ' so the statement runs outside any transaction.
        Return UpdateRecordToDB(cnn, objFldNamesAndValuesToSet, strTblName,
                                   strPrimKeyFldName, objPrimKeyVal, objFldNamesAndValuesForCrit, strMoreCrit,
                                   objMoreCritParamNamesAndValues, blnAllowExecWithoutCrit)
    End Function

    ''' <summary>
    ''' Diese Function nimmt für den Update-Befehl eine Connection als Parameter entgegen und
    ''' ...um das Offnen und Ausführen des Update-Commands UND DAS SCHLIESSEN DES CNN-OPEN RETVALS ZURÜCK IN DIE CONNECTION hier zusammenfassen zu können!
    ''' Update nur anhand des Primary Keys
    ''' </summary>
    ''' <param name="cnn">Die Connection</param>
    ''' <param name="objFldNamesAndValuesToSet"></param>
    ''' <param name="strTblName">Der Name der Tabelle</param>
    ''' <param name="strPrimKeyFldName"></param>
    ''' <param name="objPrimKeyVal"></param>
    ''' <returns>
    ''' Execute Non-Query Rückgabewert. Enspricht der Anzahl der geänderten Datensätze
    ''' -1 bei Error
    ''' </returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Function UpdateRecordToDBOnPrimKeyCOM(cnn As System.Data.Common.DbConnection, ByRef objFldNamesAndValuesToSet() As Object,
                                                 strTblName As String, strPrimKeyFldName As String, objPrimKeyVal As Object) As Integer
        ' Passes only the key criterion. If the key cannot form a criterion, the guard without the
        ' allow flag makes this call end in -1.
        Return UpdateRecordToDB(cnn, objFldNamesAndValuesToSet, strTblName, strPrimKeyFldName, objPrimKeyVal)
    End Function

    ''' <summary>
    ''' Versucht den Record zu updaten und versucht dann den Datensatz auf Wunsch aktuell wieder aus der DB zu synchronisieren
    ''' WICHTIG!!!- Achtung! Es wird der OriginalStand für den Primary Key verwendet. Alle anderen Felder werden mit dem aktuellen Stand geupdatet
    ''' Hinweis: Sehr hilfreich bei Verwendung von Merge = true- z.Bsp. in Verbindung mit hidden fields o.ä.
    ''' 
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="dr">die DataRow, die upgedatet werden soll</param>
    ''' <param name="strTblName">Der Tabellenname- falls EmptyString, wird er aus der Row ermittelt</param>
    ''' <param name="strPrimKeyFldName">...der Primary-Key-Feldname- falls EmptyString, wird er aus der Row ermittelt</param>
    ''' <param name="SkipColumnNameList">Spalten, die beim Update ignoriert werden sollen</param>
    ''' <param name="blnSyncDataRowToDBValuesAfterUpd">Ist dieser Paramter true, wird nach dem Update der Record aus der DB in die übergebene Row re-synchronisiert</param>
    ''' <param name="ta">Falls mit einer Transaction gearbeitet werden soll, kann/muss die Transaction als Transaction-Parameter übergeben werden</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function UpdateRecordToDB(ByVal cnn As System.Data.Common.DbConnection,
                                                      ByVal dr As DataRow, Optional ByVal strTblName As String = "", Optional ByVal strPrimKeyFldName As String = "",
                                                      Optional ByVal SkipColumnNameList As List(Of String) = Nothing,
                                                      Optional ByVal blnSyncDataRowToDBValuesAfterUpd As Boolean = False, Optional ta As System.Data.Common.DbTransaction = Nothing) As Integer
        Dim objUpdValList() As Object = Nothing
        Dim FieldNameAndValueList As New List(Of Object)
        Dim tblColumn As DataColumn = Nothing
        Dim dt As DataTable = Nothing
        Try
            'Initialisierungen
            'wenn leer, dann aus Datarow-Table holen
            dt = dr.Table
            ' A row without a table has neither a table name nor a key definition to fall back on.
            If dt Is Nothing Then
                Throw New Exception("Die übergebene DataRow ist aktuell noch keiner DataTable zugeordnet!" & vbNewLine &
                                    "Dies ist für die Ausführung dieser Methode jedoch zwingend erforderlich!")
            End If
            If String.IsNullOrEmpty(strTblName) Then
                strTblName = dt.TableName
            End If
            'Primary Key nur, wenn notwendig aus RowTable holen!
            Dim objPrimKeyCrit() As Object = Nothing
            If String.IsNullOrEmpty(strPrimKeyFldName) AndAlso dt.PrimaryKey.Length > 1 Then
                ' A key of several columns becomes name/value criteria, one pair per key column.
                objPrimKeyCrit = dt.PrimaryKey.SelectMany(Function(c) New Object() {c.ColumnName, dr(c, DataRowVersion.Original)}).ToArray
            ElseIf String.IsNullOrEmpty(strPrimKeyFldName) Then
                ' If the table defines no key, Substring gets a length of -1, throws, and the
                ' method returns -1.
                For Each tblColumn In dt.PrimaryKey
                    strPrimKeyFldName = strPrimKeyFldName & tblColumn.ColumnName & ","
                Next
                strPrimKeyFldName = strPrimKeyFldName.Substring(0, strPrimKeyFldName.Length - 1)
            End If
            ' The Original version is read so that a key changed in the row still finds the stored
            ' record. A row in the Added state has no Original version, so the read throws and the
            ' method returns -1.
            Dim objPrimKeyValue As Object = If(objPrimKeyCrit Is Nothing, dr.Item(strPrimKeyFldName, DataRowVersion.Original), Nothing)

            'Geänderte Felder und die geänderten Values zurückholen
            FieldNameAndValueList = clsDataSQLTools.GetDataRowChangedColumNamesAndValues(dr, DataRowChangedColumnValuesRetModeEnum.ColNameCurrentValue, SkipColumnNameList)
            objUpdValList = FieldNameAndValueList.ToArray

            'Update direkt in der DB
            Dim intDbRow As Integer = clsDataSQLTools.UpdateRecordToDB(cnn, objUpdValList, strTblName, strPrimKeyFldName, objPrimKeyValue, objPrimKeyCrit, ta:=ta)

            ' The sync runs whatever the update returned, including 0 or -1.
            If blnSyncDataRowToDBValuesAfterUpd = True Then
                clsDataSQLTools.SyncDataRowToDBValues(cnn, dr, strTblName, strPrimKeyFldName, ta:=ta)
            End If

            ' This is the update's result: rows changed, or -1 on error.
            Return intDbRow
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try
    End Function

#End Region

#Region "DB-Delete-Function"

    ''' <summary>
    ''' Löscht Datensätze in der übergebenen Tabelle gemäß Primary Key und/oder Kriterien
    ''' </summary>
    ''' <param name="cnn">Die aktuell verwendete Connection</param>
    ''' <param name="strTblName">Der Name der Tabelle</param>
    ''' <param name="strPrimKeyFldName">Der Name des Prim-Key-Feldes in der Tabelle</param>
    ''' <param name="objPrimKeyVal">Der Prim-Key-Wert des zu löschenden Datensatzes</param>
    ''' <param name="objFldNamesAndValuesForCrit">Alle Feldnamen (+Values) die in Verbindung mit AND in den Where-Teil enthalten sein sollen</param>
    ''' <param name="strMoreCrit">Alle Zusatz-Kriterien, die im Where-CRIT-Teil enthalten sein sollen (ohne Where- UND-prefix)</param>
    ''' <param name="objMoreCritParamNamesAndValues">Alle Parameter-Namen und -Werte für die, falls erforterlich, @Parameter in MoreParam enthalten sind</param>
    ''' <param name="blnAllowExecWithoutCrit">Parameter, der dazu dient, Massen-Löschvorgänge zu unterbinden, falls keine Kriterien angegeben wurden
    ''' Im Zweifelsfall also auf FALSE setzen!</param>
    ''' <param name="ta">Falls mit einer Transaction gearbeitet wird, kann/muss hier die Transaction übergeben werden</param>
    ''' <returns></returns>
    ''' <remarks>Übernimmt IM FEHLERFALL -1</remarks>
    Public Overloads Shared Function DeleteRecordInDB(cnn As System.Data.Common.DbConnection, strTblName As String,
                       Optional strPrimKeyFldName As String = "", Optional objPrimKeyVal As Object = Nothing,
                       Optional ByVal objFldNamesAndValuesForCrit() As Object = Nothing,
                       Optional strMoreCrit As String = "", Optional ByVal objMoreCritParamNamesAndValues As Object() = Nothing,
                       Optional ByVal blnAllowExecWithoutCrit As Boolean = False, Optional ta As System.Data.Common.DbTransaction = Nothing) As Integer
        Dim delSql As New System.Text.StringBuilder("")
        Dim delCmd As System.Data.Common.DbCommand
        Dim intLastMissingTblIndexListID As Integer = -1
        Dim objNewValue As Object = Nothing
        Dim intParamCounter As Integer = 0

        Dim strCritString As String = ""
        Dim blnUsePrimKeyCrit As Boolean = False
        Dim blnUseMoreCrit As Boolean = False
        Dim blnMoreCritOperatorsGiven As Boolean = False
        Dim intFldNamesAndValuesCritCount As Integer

        Dim intDBSysID As DBSysEnum = DBSysEnum.NotDefined
        Dim blnError As Boolean = False
        Try
            ' Without a table name the statement cannot be built at all, so this is checked before
            ' anything else.
            If String.IsNullOrEmpty(strTblName) Then
                Throw New Exception("Der Tabellenname muss beim Löschen eines Datensatzes angegeben werden!")
            End If
            intDBSysID = GetDBSystemIDFromConnectionType(cnn)
            If intDBSysID <= 0 Then
                Throw New Exception("Aus der Connection konnte das Datenbank-System nicht abgeleitet werden- bzw. das Datenbank-System ist nicht implementiert!")
            End If

            'Kriterien-String bauen
            'Da nur der Command.Text der Delete-Anweisung generiert wird...funktioniert die Klammerung für weitere Kriterien und PrimaryKey
            'nicht und ich muss die Klammer für die "weiteren" Kriterien als String übergeben lassen...und setz diese bitte so, daß sie genau diesen
            'Ausdruck umfasst!!!!
            strCritString = BuildCritString(strPrimKeyFldName, objPrimKeyVal, conPrimKeyValParamName,
                                                objFldNamesAndValuesForCrit, strMoreCrit, objMoreCritParamNamesAndValues,
                                                blnMoreCritOperatorsGiven, blnUsePrimKeyCrit, intFldNamesAndValuesCritCount, blnUseMoreCrit, blnError, "1=2", False)
            If blnError Then
                Throw New Exception("Error bei der Generierung des SQL-Kriterien-Ausdrucks!" & vbNewLine &
                                    "Der Update-Command wird nicht ausgeführt.")
            End If
            'Ist das Ausführen des Commands überhaupt zulässig?
            'Hinweis: Normalerweise ist immer mindestens eine der Critbedingungen erfüllt, daher wird ein Etwaiger Fehler der durch eine
            'fehlende True-Bedingung geworfen würde, an einer anderen Stelle schon abgefangen!
            If Not blnUsePrimKeyCrit AndAlso intFldNamesAndValuesCritCount <= 0 AndAlso Not blnUseMoreCrit Then
                If Not blnAllowExecWithoutCrit Then
                    Throw New Exception("Das Ausführen der Datenbank-Delete-Anweisung OHNE Angabe von Kriterien (WHERE...) ist aus Sicherheisgründen nur möglich, wenn zusätzlich der entsprechende 'Allow-Parameter' aktiv auf TRUE gesetzt wird!")
                End If
            End If

            'Prepared Statement string erzeugen
            delSql.Append("DELETE FROM " & strTblName)
            'Crit-String dranhängen
            If Not String.IsNullOrEmpty(strCritString) Then
                delSql.Append(vbNewLine & "WHERE" & vbNewLine & strCritString)
            End If

            delCmd = cnn.CreateCommand
            delCmd.CommandText = delSql.ToString
            If Not ta Is Nothing Then
                delCmd.Transaction = ta
            End If
            'Parameter-Werte für die Kriterien abfüllen
            Dim intCritParamCount As Integer = FillCritStringParameters(delCmd, intDBSysID, strPrimKeyFldName, objPrimKeyVal,
                                                      blnUsePrimKeyCrit, intFldNamesAndValuesCritCount, blnUseMoreCrit, blnMoreCritOperatorsGiven,
                                                      objFldNamesAndValuesForCrit, objMoreCritParamNamesAndValues, blnError)
            If blnError Then
                Throw New Exception("Error beim Füllen der Kriterien-Parameter für den Command!")
            End If
            Dim connOpRet As CnnOpenRetEnum = OpenCnn(cnn)
            Dim intRowsAffected As Integer = delCmd.ExecuteNonQuery()
            ' Same fallback as in the update. For SQL Server a -1 from ExecuteNonQuery is replaced
            ' by @@ROWCOUNT.
            If intRowsAffected = -1 Then
                If intDBSysID = DBSysEnum.MSSQLServer Then
                    delCmd.CommandText = "SELECT @@ROWCOUNT"
                    intRowsAffected = CInt(delCmd.ExecuteScalar)
                End If
            End If
            CloseCnnIfOpenedBefore(cnn, connOpRet, False)
            Return intRowsAffected 'Gibt die Anzahl der gelöschten Datensätze zurück- oder -1

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Löscht einen Datensatz in der DB, der aktuell in der übergebenen Row in der RowTBL so definiert ist.
    ''' WICHTIG!!!- Achtung! Es wird der OriginalVal für den Primary Key verwendet
    ''' Hinweis: Dies macht speziell bei Rows Sinn, die durch Merge und Hidden Fields etc. gekennzeichnet sind
    ''' </summary>
    ''' <param name="cnn">Die Connection der DB</param>
    ''' <param name="dr">Die Row, die zum Löschen des Datensatzes verwendet werden soll</param>
    ''' <param name="strTblName">Optional kann der Tabellenname mit übergeben werden. Falls kein Wert übergeben wird, wird der Tabellenname aus der Tabelle der Row geholt</param>
    ''' <param name="strPrimKeyFldName">Optional kann der Name des PrimaryKey-Feldes mit übergeben werden. Falls kein Wert übergeben wird, wird der PrimaryKey-Feldname aus der Tabelle der Row geholt</param>
    ''' <param name="ta">Falls mit einer Transaction gearbeitet wird, kann/muss die Transaction als Parameter übergeben werden</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function DeleteRecordInDB(ByVal cnn As System.Data.Common.DbConnection,
                                                      ByVal dr As DataRow, Optional ByVal strTblName As String = "",
                                                      Optional ByVal strPrimKeyFldName As String = "",
                                                      Optional ta As System.Data.Common.DbTransaction = Nothing) As Integer
        Dim dt As DataTable = Nothing
        Dim objPrimKeyValue As Object
        Try
            ' The table is only fetched from the row when a name or key is missing.
            If String.IsNullOrEmpty(strTblName) Then
                dt = dr.Table
                If dt Is Nothing Then
                    Throw New Exception("Die übergebene DataRow ist aktuell noch keiner DataTable zugeordnet!" & vbNewLine &
                                        "Dies ist für die Ausführung dieser Methode jedoch zwingend erforderlich, wenn der Tabellenname nicht explizit übergeben wird!")
                End If
                strTblName = dt.TableName
            End If
            If String.IsNullOrEmpty(strPrimKeyFldName) Then
                ' dt is still Nothing when the table name was passed but the key name was not.
                If dt Is Nothing Then dt = dr.Table
                For Each clmKeyColumn As DataColumn In dt.PrimaryKey
                    strPrimKeyFldName = strPrimKeyFldName & clmKeyColumn.ColumnName & ","
                Next
                ' With no key defined, the string is empty and Substring throws, so the method
                ' returns -1.
                strPrimKeyFldName = strPrimKeyFldName.Substring(0, strPrimKeyFldName.Length - 1)
            End If
            ' The Original version is read because a row in the Deleted state has no Current
            ' version. The key is still reachable this way after Delete was called on the row.
            objPrimKeyValue = dr.Item(strPrimKeyFldName, DataRowVersion.Original)
            Return clsDataSQLTools.DeleteRecordInDB(cnn, strTblName, strPrimKeyFldName, objPrimKeyValue, ta:=ta)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return -1
        End Try

    End Function

#End Region

#Region "Datensatz neu aus DB synchronisieren"

    ''' <summary>
    ''' Versucht den aktuellen Datensatz aus der DB zu synchronisieren.
    ''' Hinweis: Sehr hilfreich bei Verwendung von Merge = true- z.Bsp. in Verbindung mit hidden fields o.ä.
    ''' Bei dieser Methode ist der Update-Wert der DataRow irrelevant und können daher Änderungen auch direkt in die Tabelle übergeben werden.
    ''' 
    ''' </summary>
    ''' <param name="cnn">Der DB-Connection</param>
    ''' <param name="dr">die DR, die upgedatet werden soll</param>
    ''' <param name="strTblName">Optional kann der Tabellenname mit übergeben werden. Falls kein Wert übergeben wird, wird der Tabellenname aus der DataRow ermittelt</param>
    ''' <param name="strPrimKeyFldName">Optional kann der Name des PrimaryKey-Feldes mit übergeben werden. Falls kein Wert übergeben wird, wird der PrimaryKey-Feldname aus der Tabelle der Row geholt</param>
    ''' <param name="SkipColumnNameList">Spalten, die beim Synchronisieren ignoriert werden sollen</param>
    ''' <param name="blnDoAcceptChanges">AcceptChanges auf DR anwenden? So/ja nein? vielleicht möchte man das mal nicht</param>
    ''' <param name="intDataRowVersionToUseForPrimKeyVal">Die DataRowVersion die zur Synchronisation in die DataRow beim Aufbau des PrimKeyValue-Parameters verwendet werden soll</param>
    ''' <returns>Anzahl der geänderten Werte oder -1 bei Fehler</returns>
    ''' <remarks></remarks>
    <Runtime.InteropServices.ComVisible(False)>
    Public Overloads Shared Function SyncDataRowToDBValues(ByVal cnn As System.Data.Common.DbConnection,
                                                            dr As DataRow, Optional strTblName As String = "", Optional strPrimKeyFldName As String = "",
                                                            Optional ByVal SkipColumnNameList As List(Of String) = Nothing,
                                                            Optional ByVal blnDoAcceptChanges As Boolean = False,
                                                            Optional ByVal intDataRowVersionToUseForPrimKeyVal As DataRowVersion = DataRowVersion.Current,
                                                            Optional ta As System.Data.Common.DbTransaction = Nothing) As Integer
        Dim cmd As System.Data.Common.DbCommand
        Dim reader As System.Data.Common.DbDataReader
        'WICHTIG!!! Nicht mehr öffnen, sondern Open-Vermerk aus Connection abfragen!
        Dim connOpRet As CnnOpenRetEnum
        Dim affectedRecordCount As Integer

        Try
            'Initialisierungen
            'wenn leer, dann aus Datarow-Table holen
            If String.IsNullOrEmpty(strTblName) Then
                strTblName = dr.Table.TableName
            End If
            'Primary Key nur, wenn notwendig aus RowTable holen!
            If String.IsNullOrEmpty(strPrimKeyFldName) Then
                ' Only a single-column key is read here. A composite key throws, and a table
                ' without a key fails at PrimaryKey(0).
                If dr.Table.PrimaryKey.Length > 1 Then
                    Throw New Exception("Der Primary-Key der Tabelle besteht aus mehr als einem Feld. Dies wird derzeit von dieser Procedure noch nicht unterstützt!")
                End If
                strPrimKeyFldName = dr.Table.PrimaryKey(0).ColumnName
            End If

            cmd = cnn.CreateCommand
            ' A pending transaction must be handed to every command on its connection.
            cmd.Transaction = ta
            ' Table and key names are inserted unbracketed as given. Only the key value is passed
            ' as a parameter.
            cmd.CommandText = "SELECT * FROM " & strTblName & " WHERE " & strPrimKeyFldName & " = " & conPrimKeyValParamName 'SELECT * FROM T_Abfahrtstelle WHERE [AbfahrtstelleID] = @AbfahrtstelleID
            Dim prmPrimkeyToSyncToAdd As System.Data.Common.DbParameter = cmd.CreateParameter
            prmPrimkeyToSyncToAdd.ParameterName = conPrimKeyValParamName
            prmPrimkeyToSyncToAdd.SourceColumn = strPrimKeyFldName
            ' A detached row ignores the requested version and reads Proposed instead.
            prmPrimkeyToSyncToAdd.Value = dr.Item(strPrimKeyFldName, CType(IIf(Not dr.RowState = DataRowState.Detached, intDataRowVersionToUseForPrimKeyVal, DataRowVersion.Proposed), DataRowVersion))
            cmd.Parameters.Add(prmPrimkeyToSyncToAdd)

            connOpRet = OpenCnn(cnn)
            reader = Nothing
            Try
            reader = cmd.ExecuteReader()

            ' When no record matches, nothing changes and 0 is returned.
            If reader.HasRows Then
                Dim dtColumn As DataColumn
                ' Only the first record is read, which is enough as long as the key is unique.
                reader.Read()
                'ALLE Änderungen übertragen
                'Es laufen alle Felder der Tabelle, außer den "SkipColumnNames" durch!
                For i As Integer = 0 To reader.FieldCount - 1
                    Dim fieldName As String = reader.GetName(i)
                    dtColumn = dr.Table.Columns(fieldName)
                    If Not dtColumn Is Nothing Then
                        'Bei PK-Feldern NICHT syncronisieren!!!
                        If dtColumn.ColumnName.Equals(strPrimKeyFldName, StringComparison.OrdinalIgnoreCase) Then
                            Continue For
                        End If
                        'Felder, die zur Synchronisation NICHT vorgesehen sind, werden übersprungen
                        If SkipColumnNameList IsNot Nothing AndAlso SkipColumnNameList.Contains(fieldName) Then
                            Continue For
                        End If
                        ' Equals compares boxed values including their type, so an Int32 cell and
                        ' an Int64 database value count as different and are written. DBNull
                        ' against DBNull counts as equal.
                        If Not dr.Item(dtColumn.Ordinal).Equals(reader.GetValue(i)) Then
                            dr.Item(dtColumn.Ordinal) = reader.GetValue(i)
                            ' The counter counts changed cells, not records. For example, three
                            ' refreshed columns give 3.
                            affectedRecordCount += 1 'Es wurde eine Zelle upgedated!
                        End If
                    Else
                        'KANN AUCH PASSIEREN, dass ein Feld der DB-Tabelle in der DataTable nicht existiert
                        '- es wird dann einfach ignoriert
                    End If
                Next
            End If
            ' The reader is closed before the connection. A connection cannot be closed for reuse
            ' while its reader is still open.
            Finally
                If reader IsNot Nothing Then reader.Close()
                CloseCnnIfOpenedBefore(cnn, connOpRet, False)
            End Try

            ' AcceptChanges also commits any changes the row held before the sync. It runs only if
            ' a cell changed and the row belongs to a table.
            If blnDoAcceptChanges AndAlso affectedRecordCount > 0 AndAlso Not dr.RowState = DataRowState.Detached Then
                dr.AcceptChanges()
            End If

            Return affectedRecordCount
        Catch ex As Exception
            ' -1 marks an error. Any cells written before the failure stay written.
            affectedRecordCount = -1
            clsErrHandler.DisplayError(ex)
            Return affectedRecordCount
        End Try

    End Function

#End Region

#Region "Lese den letzten Identity-Wert aus der DB nach Insert-Update-Command"

    ''' <summary>
    ''' Gibt den zuletzt generierten Identity-Wert der DB zurück
    ''' </summary>
    ''' <param name="cnn">Connection</param>
    ''' <param name="strIdentitySelect">
    ''' Diesen Wert auf String.Empty setzen, damit die Select-Anweisung für MS-Access bzw. SQL-Server automatisch ermittelt wird!
    ''' Ansonsten die Select-Anweisung zum Ermitteln des Identity-Wertes übergeben.</param>
    ''' <param name="intRetOnError">Der Wert, der zurückgegeben werden soll, falls ein Fehler aufgetreten ist</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.InteropServices.ComVisible(False)>
    Public Shared Function GetDBLastIdentity(ByRef cnn As System.Data.Common.DbConnection, Optional ByRef strIdentitySelect As String = "", Optional ByVal intRetOnError As Integer = -2147483648) As Integer
        Try
            ' The connection is neither opened nor closed here. It must already be open, and it
            ' must be the connection of the insert, because @@IDENTITY and SCOPE_IDENTITY are per
            ' session.
            Dim cmd As System.Data.Common.DbCommand = cnn.CreateCommand()
            Dim retValue As Integer
            Dim intDBSysID As DBSysEnum = DBSysEnum.NotDefined
            intDBSysID = GetDBSystemIDFromConnectionType(cnn)


            ' The parameter is ByRef, so an automatically chosen select is written back to the
            ' caller's variable.
            If String.IsNullOrEmpty(strIdentitySelect) Then
                Select Case intDBSysID
                    Case DBSysEnum.MSAccess
                        ' Access supports only @@IDENTITY for this.
                        strIdentitySelect = "SELECT @@IDENTITY"
                    Case DBSysEnum.MSSQLServer
                        strIdentitySelect = "SELECT @@IDENTITY"
                    Case Else
                        strIdentitySelect = ""
                        Throw New Exception("Bitte übergeben Sie für die Function 'GetDBLastIdentity' den Identity-Select." & vbNewLine &
                                            "Dieser kann für den übergebenen Connection-Typ nicht automatisch ermittelt werden." & vbNewLine &
                                            cnn.GetType.Name)
                End Select
            Else
                'Falls Wert übergeben- 1:1 übernehmen!
            End If
            cmd.CommandText = strIdentitySelect 'Select
            ' A NULL result or a value beyond the Integer range makes CInt throw, and
            ' intRetOnError is returned. The default is Integer.MinValue, so it cannot be confused
            ' with a real identity.
            retValue = CInt(cmd.ExecuteScalar)
            Return retValue
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return intRetOnError
        End Try

    End Function

#End Region

#Region "Get Relationen einer Tabelle zu anderen Tabellen per Code in Dataset"

    ''' <summary>
    ''' Ermittelt zu einer Tabelle oder mehreren die Relationen zu anderen Tabellen
    ''' und gibt diese als eine temporäre DataTable zurück
    ''' Ist nur für den SQLServer!
    ''' </summary>
    ''' <param name="cnn">
    ''' WICHTIG! als SQLServer-Connection</param>
    ''' <param name="strPrimKeyTblName">
    ''' WICHTIG!: Hierbei muss es sich um die Primaty-Key Tabelle/n bzw. den/die Namen der 
    ''' Tabelle/n, von denen weitere Tabellen abhängig sind- von denen diese quasi abhängen,
    ''' handeln!</param>
    ''' <param name="strForeignKeyTblName">
    ''' Das ist die ABHÄNGIGE Tabelle- also keine "Stamm-Verwaltungs-Tbl."
    ''' Die Tbl. auf der die Details agezeigt werden können sollen!</param>
    ''' <returns>DataTable mit den Relationen oder Nothing bei Fehler</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetTblRelatedTbls(ByVal cnn As System.Data.SqlClient.SqlConnection,
                                         ByVal strPrimKeyTblName As String, Optional strForeignKeyTblName As String = "") As System.Data.DataTable
        Dim connOpRet As CnnOpenRetEnum
        Dim table As System.Data.DataTable = New System.Data.DataTable("Relations")
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Try
            Dim cmd As System.Data.SqlClient.SqlCommand = cnn.CreateCommand()
            cmd.CommandType = System.Data.CommandType.StoredProcedure
            ' sp_fkeys returns one row per key column of each relation. A relation over two
            ' columns therefore gives two rows.
            cmd.CommandText = "sp_fkeys" 'System-Stored-Procedure des SQL-Servers
            cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@pktable_name", strPrimKeyTblName))
            If Not String.IsNullOrEmpty(strForeignKeyTblName) Then
                ' Without a foreign-key table name, all tables referencing the primary-key table
                ' are listed.
                cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter("@fktable_name", strForeignKeyTblName))
            End If
            connOpRet = OpenCnn(cnn)
            reader = cmd.ExecuteReader()
            ' Load reads the whole result before Finally closes the reader.
            table.Load(reader)
            Return table

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        Finally
            ' The reader is closed before the connection is restored in every path, including
            ' errors.
            If reader IsNot Nothing Then
                reader.Close()
            End If
            CloseCnnIfOpenedBefore(cnn, connOpRet, False)
        End Try

    End Function

    ''' <summary>
    ''' Wie oben für COM
    ''' Ermittelt zu einer Tabelle oder mehreren die Relationen zu anderen Tabellen
    ''' und gibt diese als eine temporäre DataTable zurück
    ''' Ist nur für den SQLServer!
    ''' </summary>
    ''' <param name="cnn">
    ''' WICHTIG! als SQLServer-Connection</param>
    ''' <param name="strPrimKeyTblName">
    ''' WICHTIG!: Hierbei muss es sich um die Primaty-Key Tabelle/n bzw. den/die Namen der 
    ''' Tabelle/n, von denen weitere Tabellen abhängig sind- von denen diese quasi abhängen,
    ''' handeln!</param>
    ''' <param name="strForeignKeyTblName">
    ''' Das ist die ABHÄNGIGE Tabelle- also keine "Stamm-Verwaltungs-Tbl."
    ''' Die Tbl. auf der die Details agezeigt werden können sollen!</param>
    ''' <returns>DataTable mit den Relationen oder Nothing bei Fehler</returns>
    ''' <remarks></remarks>
    Public Function GetTblRelatedTblsCOM(ByVal cnn As System.Data.SqlClient.SqlConnection,
                                         ByVal strPrimKeyTblName As String, Optional ByVal strForeignKeyTblName As String = "") As System.Data.DataTable
        ' Instance wrapper so COM clients can reach the shared method. It requires a
        ' SqlConnection, as the shared method does.
        Return GetTblRelatedTbls(cnn, strPrimKeyTblName, strForeignKeyTblName)
    End Function

#End Region

End Class
