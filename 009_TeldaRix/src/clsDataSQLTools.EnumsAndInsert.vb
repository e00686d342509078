Imports System.Data.Common
Imports System.Runtime.InteropServices

Partial Public Class clsDataSQLTools

#Region "Enums"

    ''' <summary>
    ''' Datenbank-System einer Connection. Werte &lt;= 0 bedeuten: nicht erkannt bzw. nicht implementiert.
    ''' Weitere Namen anderer Versionen stehen für das gleiche System.
    ''' </summary>
    <ComVisible(True)>
    Public Enum DBSysEnum
        NotImplemented = -1
        NotDefined = 0
        MSAccess = 1
        MSSQLServer = 2
        MySQL = 3
        MSDotNetDataSet = 4
        MSAccessJet = MSAccess
        OleDB_NonSecure = MSAccess
        MSSQLSvr = MSSQLServer
    End Enum

    ''' <summary>
    ''' Ergebnis von OpenCnn. 0 ist ErrorOccured, damit eine nicht zugewiesene Variable die Connection nicht schließt.
    ''' </summary>
    <ComVisible(True)>
    Public Enum CnnOpenRetEnum
        ErrorOccured = 0
        Opened = 1
        WasOpenYet = 2
    End Enum

    <ComVisible(True)>
    Public Enum CnnStateMemEnum
        NotOpen = 0
        Open = 1
    End Enum

    <ComVisible(True)>
    Public Enum CloneConnectionOpenModeEnum
        LeaveClosed = 0
        OpenIfTemplateIsOpen = 1
        AlwaysOpen = 2
    End Enum

    <ComVisible(True)>
    Public Enum SqlDataTypeEnum
        Numeric = 1
        DateTime = 2
        [String] = 3
    End Enum

    <ComVisible(True)>
    Public Enum GetRecOnDataRowFldListValuesRetModeEnum
        DataTable = 0
        FldValOfFirstFoundRec = 1
        ''' <summary>alle gefundenen Datensätze als DataTable</summary>
        AllRows = DataTable
    End Enum

    <ComVisible(True)>
    Public Enum DataTableGetByEnum
        DataReaderLoad = 0
        DataAdapterFill = 1
    End Enum

    <Flags()>
    <ComVisible(True)>
    Public Enum SetDataTableColumDftValModeEnum
        DontSet = 0
        TryEvalDBColumnExpr = 1
        SetDBColulumnExprToExtendedProp = 2
        TryEvalDBColumnExprAndSetExpToExtendedProp = TryEvalDBColumnExpr Or SetDBColulumnExprToExtendedProp
        ''' <summary>keine Default-Werte: leere Felder bleiben DBNull</summary>
        KeepEmptyAsDBNull = DontSet
        clsDataSQL_SetDftVal2Nothing = DontSet
    End Enum

    <Flags()>
    <ComVisible(True)>
    Public Enum DataRowChangedColumnValuesRetModeEnum
        ColNameOnly = 0
        ColNameOriginalValue = 1
        ColNameCurrentValue = 2
    End Enum

    ''' <summary>
    ''' Wie der Wert des Primary-Key-Feldes beim Insert entsteht (siehe InsertRecordToDB).
    ''' Namen anderer Versionen stehen für den Modus gleicher Bedeutung.
    ''' </summary>
    <ComVisible(True)>
    Public Enum PrimKeyFldValueGenModeEnum
        ''' <summary>nicht angegeben: ein vorhandener Wert wird übernommen, sonst vergibt die DB den Wert</summary>
        NotDefined = 0
        ''' <summary>die DB vergibt den Wert (Identity/AutoWert), er wird danach gelesen</summary>
        DBAutoVal = 1
        ''' <summary>der übergebene Wert wird eingefügt</summary>
        userProvidedValues = 2
        ''' <summary>größter Wert + 1 (mind. 1)</summary>
        LargestNumberPlusOne = 3
        ''' <summary>Min(-1, kleinster Wert - 1)</summary>
        MaxPrimKeyFldToNegativeMinOneOrLessValue = 4
        ''' <summary>Min(0, kleinster Wert - 1)</summary>
        MaxPrimKeyFldToZeroOrLessValue = 5
        ''' <summary>Kindtabelle einer 1:1-Beziehung: der Wert kommt aus dem Feld der Elterntabelle (übergebener Wert)</summary>
        ParentFldNextMaxInt = 6
        ''' <summary>neue Guid als Text</summary>
        StrGuid = 7
        ''' <summary>neue Guid</summary>
        Guid = 8

        Undef = NotDefined
        automatic = DBAutoVal
        IdentitySBAutoInc = DBAutoVal
        IntSBFindNextNumber = LargestNumberPlusOne
        IntSBFindNextNumberDesc = MaxPrimKeyFldToNegativeMinOneOrLessValue
        IsChldTblOfOne2OneRelType = ParentFldNextMaxInt
        clsDataSQL_DoNotChange = userProvidedValues
        clsDataSQL_SetPrimKeyFldVal2DBDft = DBAutoVal
        clsDataSQL_GetPrimKeyFldValByIdentity = DBAutoVal
        clsDataSQL_GetPrimKeyFldValBySeq = DBAutoVal
        clsDataSQL_GetPrimKeyFldValByMaxPlus1 = LargestNumberPlusOne
    End Enum

    <ComVisible(True)>
    Public Enum DataActionEnum
        Delete = 1
        Insert = 2
        Update = 3

        Del = Delete
        Ins = Insert
        InsEmpty = Insert
        InsOnlyNewRecs = Insert
        clsDataSQL_Insert = Insert
        Upd = Update
        UpdWithKey = Update
        clsDataSQL_Update = Update
    End Enum

    <ComVisible(True)>
    Public Enum ValueToTextConvertModeEnum
        [ToString] = 0
        ToSqlWhereExpr_OleDb = 1
        ToSqlWhereExpr_SqlServer = 2
    End Enum

    <ComVisible(True)>
    Public Enum sqlANDorOREnum
        sqlAND = 0
        sqlOR = 1
    End Enum

    ''' <summary>
    ''' System.Data.DbType für COM-Clients (gleiche Werte).
    ''' </summary>
    <ComVisible(True)>
    Public Enum DBTypeEnumCOM
        AnsiString = DbType.AnsiString
        Binary = DbType.Binary
        [Byte] = DbType.Byte
        [Boolean] = DbType.Boolean
        Currency = DbType.Currency
        [Date] = DbType.Date
        DateTime = DbType.DateTime
        [Decimal] = DbType.Decimal
        [Double] = DbType.Double
        Guid = DbType.Guid
        Int16 = DbType.Int16
        Int32 = DbType.Int32
        Int64 = DbType.Int64
        [Object] = DbType.Object
        [SByte] = DbType.SByte
        [Single] = DbType.Single
        [String] = DbType.String
        Time = DbType.Time
        UInt16 = DbType.UInt16
        UInt32 = DbType.UInt32
        UInt64 = DbType.UInt64
        VarNumeric = DbType.VarNumeric
        AnsiStringFixedLength = DbType.AnsiStringFixedLength
        StringFixedLength = DbType.StringFixedLength
        Xml = DbType.Xml
        DateTime2 = DbType.DateTime2
        DateTimeOffset = DbType.DateTimeOffset
    End Enum

#End Region

#Region "Kriterien, Select, Insert"

    Private Shared ReadOnly _CritOperators As String() = {"=", "<>", "<", ">", "<=", ">=", "LIKE", "NOT LIKE"}

    ''' <summary>
    ''' Baut den Kriterien-Teil (ohne WHERE) eines Befehls mit Parameter-Platzhaltern, passend zu FillCritStringParameters:
    ''' zuerst das Primary-Key-Kriterium "[Pk] = @PrimKeyFldCritVal", dann je Feld "[Feld] = @Feld_CritVal_n" (n = Position des Feldes, ab 1),
    ''' zuletzt "(strMoreCrit)"; alles mit AND verbunden. Ein Feld mit Nothing/DBNull wird "[Feld] IS NULL" (bei Operator &lt;&gt; "IS NOT NULL") und bekommt keinen Parameter;
    ''' ein Primary-Key-Wert Nothing/DBNull ergibt strCritOnNullPrimKeyVal.
    ''' objFldNamesAndValuesForCrit hält Name/Wert-Paare oder Name/Wert/Operator-Tripel (erkannt daran, dass jedes dritte Element ein Vergleichsoperator ist).
    ''' </summary>
    ''' <param name="blnMoreCritOperatorsGiven">OUT: True bei Tripeln</param>
    ''' <param name="blnUsePrimKeyCrit">OUT: True, wenn ein Primary-Key-Feld mit Wert angegeben ist (dann gibt es den Parameter @PrimKeyFldCritVal)</param>
    ''' <param name="intFldNamesAndValuesCritCount">OUT: Anzahl der Feld-Kriterien</param>
    ''' <param name="blnUseMoreCrit">OUT: True, wenn strMoreCrit angegeben ist</param>
    ''' <param name="blnError">OUT: True bei Fehler (dann Rückgabe "")</param>
    ''' <param name="strCritOnNullPrimKeyVal">Kriterium für einen leeren Primary-Key-Wert</param>
    ''' <param name="blnWithWHERE">True: "WHERE " voranstellen, falls Kriterien vorhanden</param>
    Public Shared Function BuildCritString(ByVal strPrimKeyFldName As String, ByVal objPrimKeyVal As Object, ByVal strPrimKeyValParamName As String,
                                           ByVal objFldNamesAndValuesForCrit() As Object, ByVal strMoreCrit As String, ByVal objMoreCritParamNamesAndValues() As Object,
                                           ByRef blnMoreCritOperatorsGiven As Boolean, ByRef blnUsePrimKeyCrit As Boolean,
                                           ByRef intFldNamesAndValuesCritCount As Integer, ByRef blnUseMoreCrit As Boolean, ByRef blnError As Boolean,
                                           Optional ByVal strCritOnNullPrimKeyVal As String = "1=2", Optional ByVal blnWithWHERE As Boolean = False) As String
        Dim lstCrit As New List(Of String)
        Try
            ' A key field with a null value matches nothing: strCritOnNullPrimKeyVal, and no key parameter.
            blnUsePrimKeyCrit = False
            If Not String.IsNullOrEmpty(strPrimKeyFldName) Then
                If objPrimKeyVal Is Nothing OrElse objPrimKeyVal Is DBNull.Value Then
                    lstCrit.Add(strCritOnNullPrimKeyVal)
                Else
                    blnUsePrimKeyCrit = True
                    lstCrit.Add("[" & strPrimKeyFldName & "] = " & strPrimKeyValParamName)
                End If
            End If

            blnMoreCritOperatorsGiven = False
            intFldNamesAndValuesCritCount = 0
            If objFldNamesAndValuesForCrit IsNot Nothing AndAlso objFldNamesAndValuesForCrit.Length > 0 Then
                Dim arr() As Object = objFldNamesAndValuesForCrit
                If arr.Length Mod 3 = 0 Then
                    blnMoreCritOperatorsGiven = True
                    For i As Integer = 2 To arr.Length - 1 Step 3
                        If Not (TypeOf arr(i) Is String AndAlso Array.IndexOf(_CritOperators, CStr(arr(i)).Trim.ToUpperInvariant) >= 0) Then
                            blnMoreCritOperatorsGiven = False
                            Exit For
                        End If
                    Next
                End If
                Dim intStep As Integer = If(blnMoreCritOperatorsGiven, 3, 2)
                If arr.Length Mod intStep <> 0 Then
                    Throw New Exception("Die Kriterien-Liste muss aus Name/Wert-Paaren (bzw. Name/Wert/Operator-Tripeln) bestehen; Anzahl: " & arr.Length.ToString)
                End If
                Dim seq As Integer = 0
                For i As Integer = 0 To arr.Length - 1 Step intStep
                    seq += 1
                    Dim strFld As String = CStr(arr(i))
                    Dim strOp As String = If(blnMoreCritOperatorsGiven, CStr(arr(i + 2)).Trim.ToUpperInvariant, "=")
                    If arr(i + 1) Is Nothing OrElse arr(i + 1) Is DBNull.Value Then
                        lstCrit.Add("[" & strFld & "] " & If(strOp = "<>", "IS NOT NULL", "IS NULL"))
                    Else
                        lstCrit.Add("[" & strFld & "] " & strOp & " @" & strFld & "_CritVal_" & seq.ToString)
                    End If
                Next
                intFldNamesAndValuesCritCount = seq
            End If

            blnUseMoreCrit = Not String.IsNullOrEmpty(strMoreCrit) AndAlso strMoreCrit.Trim.Length > 0
            If blnUseMoreCrit Then lstCrit.Add("(" & strMoreCrit & ")")

            Dim strRet As String = String.Join(" AND ", lstCrit)
            If blnWithWHERE AndAlso strRet.Length > 0 Then strRet = "WHERE " & strRet
            Return strRet
        Catch ex As Exception
            blnError = True
            clsErrHandler.DisplayError(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Select-Command zu strSelect (SELECT oder Tabellenname) mit den Kriterien aus Name/Wert-Paaren und strMoreCrit als Parameter.
    ''' Ist strPrimKeyFldName angegeben und strSelect ohne ORDER BY, wird danach sortiert, damit "der erste" Datensatz eindeutig ist.
    ''' </summary>
    Public Shared Function BuildSelectCommand(ByVal cnn As DbConnection, ByVal strSelect As String, ByVal strPrimKeyFldName As String,
                                              ByVal objFldNamesAndValuesForCrit() As Object, Optional ByVal strMoreCrit As String = "") As DbCommand
        Dim blnOps As Boolean = False, blnUsePk As Boolean = False, blnUseMore As Boolean = False, blnError As Boolean = False
        Dim intCnt As Integer = 0
        If Not IsSelectStatement(strSelect) Then strSelect = "SELECT * FROM " & strSelect
        Dim strCrit As String = BuildCritString("", Nothing, conPrimKeyValParamName, objFldNamesAndValuesForCrit, strMoreCrit, Nothing,
                                                blnOps, blnUsePk, intCnt, blnUseMore, blnError)
        If blnError Then Throw New Exception("Error bei der Generierung des SQL-Kriterien-Ausdrucks!")
        Dim sb As New System.Text.StringBuilder(strSelect.Trim)
        If strCrit.Length > 0 Then
            If System.Text.RegularExpressions.Regex.IsMatch(strSelect, "\bWHERE\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                sb.Append(" AND " & strCrit)
            Else
                sb.Append(" WHERE " & strCrit)
            End If
        End If
        If Not String.IsNullOrEmpty(strPrimKeyFldName) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(strSelect, "\bORDER\s+BY\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            sb.Append(" ORDER BY [" & strPrimKeyFldName & "]")
        End If
        Dim cmd As DbCommand = cnn.CreateCommand
        cmd.CommandText = sb.ToString
        Dim intDBSysID As DBSysEnum = GetDBSystemIDFromConnectionType(cnn)
        FillCritStringParameters(cmd, intDBSysID, "", Nothing, False, intCnt, blnUseMore, blnOps, objFldNamesAndValuesForCrit, Nothing, blnError)
        If blnError Then Throw New Exception("Error beim Füllen der Kriterien-Parameter für den Command!")
        Return cmd
    End Function

    ''' <summary>
    ''' Fügt einen Datensatz aus Name/Wert-Paaren in die Tabelle ein. Der Wert des Primary-Key-Feldes entsteht nach intPrimKeyFldValueGenMode:
    ''' DBAutoVal: die DB vergibt ihn (Identity/AutoWert, er wird danach gelesen); userProvidedValues/ParentFldNextMaxInt: der übergebene Wert;
    ''' LargestNumberPlusOne: größter Wert + 1; MaxPrimKeyFldToNegativeMinOneOrLessValue: Min(-1, kleinster Wert - 1); MaxPrimKeyFldToZeroOrLessValue: Min(0, kleinster Wert - 1);
    ''' StrGuid/Guid: neue Guid, falls kein Wert übergeben; NotDefined: ein übergebener Wert, sonst wie DBAutoVal.
    ''' </summary>
    ''' <returns>den Primary-Key-Wert des neuen Datensatzes (ohne Primary-Key-Feld: die Anzahl eingefügter Datensätze) oder Nothing bei Fehler</returns>
    <ComVisible(False)>
    Public Overloads Shared Function InsertRecordToDB(ByVal cnn As DbConnection, ByVal objFldNamesAndValues() As Object, ByVal strTblName As String,
                                                      Optional ByVal intPrimKeyFldValueGenMode As PrimKeyFldValueGenModeEnum = PrimKeyFldValueGenModeEnum.NotDefined,
                                                      Optional ByVal strPrimKeyFldName As String = "",
                                                      Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.Show,
                                                      Optional ByRef exRet As Exception = Nothing,
                                                      Optional ByVal ta As DbTransaction = Nothing) As Object
        Dim lstNames As New List(Of String)
        Dim lstValues As New List(Of Object)
        Dim objKey As Object = Nothing
        Dim blnReadIdentity As Boolean = False
        Dim connOpRet As CnnOpenRetEnum = CnnOpenRetEnum.ErrorOccured
        Try
            If objFldNamesAndValues Is Nothing Then objFldNamesAndValues = New Object() {}
            If objFldNamesAndValues.Length Mod 2 <> 0 Then
                Throw New Exception("Die Anzahl der Parameter für die Liste der Feldnamen und deren Values muss gerade sein; sie beträgt " & objFldNamesAndValues.Length.ToString & ".")
            End If
            If String.IsNullOrEmpty(strTblName) Then Throw New Exception("Für einen Insert-Befehl muss ein Tabellenname übergeben werden!")
            Dim intDBSysID As DBSysEnum = GetDBSystemIDFromConnectionType(cnn)
            If intDBSysID <= 0 Then
                Throw New Exception("Aus der Connection konnte das Datenbank-System nicht abgeleitet werden- bzw. das Datenbank-System ist nicht implementiert!")
            End If
            For i As Integer = 0 To objFldNamesAndValues.Length - 1 Step 2
                lstNames.Add(CStr(objFldNamesAndValues(i)).Trim)
                lstValues.Add(clsNullAndNothing.Nothing2DBNull(objFldNamesAndValues(i + 1)))
            Next

            Dim blnHasPk As Boolean = Not String.IsNullOrEmpty(strPrimKeyFldName)
            Dim intPkIdx As Integer = -1
            If blnHasPk Then intPkIdx = lstNames.FindIndex(Function(n) n.Equals(strPrimKeyFldName, StringComparison.OrdinalIgnoreCase))
            Dim blnPkValGiven As Boolean = intPkIdx >= 0 AndAlso lstValues(intPkIdx) IsNot DBNull.Value

            connOpRet = OpenCnn(cnn)
            If blnHasPk Then
                Select Case intPrimKeyFldValueGenMode
                    Case PrimKeyFldValueGenModeEnum.DBAutoVal
                        blnReadIdentity = True
                    Case PrimKeyFldValueGenModeEnum.NotDefined
                        blnReadIdentity = Not blnPkValGiven
                    Case PrimKeyFldValueGenModeEnum.userProvidedValues, PrimKeyFldValueGenModeEnum.ParentFldNextMaxInt
                        If Not blnPkValGiven Then Throw New Exception("Der Wert des Primary-Key-Feldes " & strPrimKeyFldName & " fehlt.")
                    Case PrimKeyFldValueGenModeEnum.LargestNumberPlusOne, PrimKeyFldValueGenModeEnum.MaxPrimKeyFldToNegativeMinOneOrLessValue, PrimKeyFldValueGenModeEnum.MaxPrimKeyFldToZeroOrLessValue
                        Dim blnMax As Boolean = (intPrimKeyFldValueGenMode = PrimKeyFldValueGenModeEnum.LargestNumberPlusOne)
                        Dim cmdMax As DbCommand = cnn.CreateCommand
                        If ta IsNot Nothing Then cmdMax.Transaction = ta
                        cmdMax.CommandText = "SELECT " & If(blnMax, "MAX", "MIN") & "([" & strPrimKeyFldName & "]) FROM " & QuoteTblName(strTblName)
                        Dim objCur As Object = cmdMax.ExecuteScalar()
                        Dim lngNew As Long
                        If blnMax Then
                            lngNew = If(objCur Is Nothing OrElse objCur Is DBNull.Value, 0L, Convert.ToInt64(objCur)) + 1
                        Else
                            Dim lngLimit As Long = If(intPrimKeyFldValueGenMode = PrimKeyFldValueGenModeEnum.MaxPrimKeyFldToZeroOrLessValue, 0L, -1L)
                            lngNew = If(objCur Is Nothing OrElse objCur Is DBNull.Value, lngLimit, Math.Min(lngLimit, Convert.ToInt64(objCur) - 1))
                        End If
                        Dim objNew As Object = If(lngNew >= Integer.MinValue AndAlso lngNew <= Integer.MaxValue, CObj(CInt(lngNew)), CObj(lngNew))
                        SetListValue(lstNames, lstValues, intPkIdx, strPrimKeyFldName, objNew)
                    Case PrimKeyFldValueGenModeEnum.StrGuid
                        If Not blnPkValGiven Then SetListValue(lstNames, lstValues, intPkIdx, strPrimKeyFldName, System.Guid.NewGuid.ToString)
                    Case PrimKeyFldValueGenModeEnum.Guid
                        If Not blnPkValGiven Then SetListValue(lstNames, lstValues, intPkIdx, strPrimKeyFldName, System.Guid.NewGuid)
                End Select
                If blnReadIdentity Then
                    If intPkIdx >= 0 Then
                        lstNames.RemoveAt(intPkIdx)
                        lstValues.RemoveAt(intPkIdx)
                    End If
                Else
                    objKey = lstValues(lstNames.FindIndex(Function(n) n.Equals(strPrimKeyFldName, StringComparison.OrdinalIgnoreCase)))
                End If
            End If

            Dim cmd As DbCommand = cnn.CreateCommand
            If ta IsNot Nothing Then cmd.Transaction = ta
            Dim sb As New System.Text.StringBuilder("INSERT INTO " & QuoteTblName(strTblName))
            If lstNames.Count = 0 Then
                sb.Append(" DEFAULT VALUES")
            Else
                Dim lstParNames As New List(Of String)
                For i As Integer = 0 To lstNames.Count - 1
                    Dim par As DbParameter = cmd.CreateParameter
                    par.ParameterName = "@" & lstNames(i) & "_InsVal_" & (i + 1).ToString
                    par.SourceColumn = lstNames(i)
                    Dim objVal As Object = lstValues(i)
                    If intDBSysID = DBSysEnum.MSAccess AndAlso TypeOf objVal Is DateTime Then
                        objVal = clsDateTime.LimitDateTimeOnSeconds(CType(objVal, DateTime?), True, Nothing)
                    End If
                    If intDBSysID = DBSysEnum.MSAccess AndAlso TypeOf objVal Is Decimal Then par.DbType = DbType.Currency
                    par.Value = objVal
                    cmd.Parameters.Add(par)
                    lstParNames.Add(par.ParameterName)
                Next
                sb.Append(" ([" & String.Join("], [", lstNames) & "]) VALUES (" & String.Join(", ", lstParNames) & ")")
            End If

            If blnReadIdentity AndAlso intDBSysID = DBSysEnum.MSSQLServer Then
                ' SCOPE_IDENTITY only sees the insert when it runs in the same batch.
                cmd.CommandText = sb.ToString & "; SELECT SCOPE_IDENTITY();"
                objKey = cmd.ExecuteScalar()
            Else
                cmd.CommandText = sb.ToString
                Dim intRows As Integer = cmd.ExecuteNonQuery()
                If blnReadIdentity Then
                    cmd.Parameters.Clear()
                    cmd.CommandText = "SELECT @@IDENTITY"
                    objKey = cmd.ExecuteScalar()
                ElseIf Not blnHasPk Then
                    objKey = intRows
                End If
            End If
            If objKey Is DBNull.Value Then Throw New Exception("Der Primary-Key-Wert des eingefügten Datensatzes konnte nicht gelesen werden (Table:" & strTblName & ").")
            If TypeOf objKey Is Decimal AndAlso Decimal.Truncate(CDec(objKey)) = CDec(objKey) AndAlso CDec(objKey) <= Integer.MaxValue AndAlso CDec(objKey) >= Integer.MinValue Then objKey = CInt(objKey)
            CloseCnnIfOpenedBefore(cnn, connOpRet, False)
            Return objKey
        Catch ex As Exception
            CloseCnnIfOpenedBefore(cnn, connOpRet, False)
            exRet = ex
            clsErrHandler.DisplayError(ex, "Table:" & strTblName, intExHandlingMode)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fügt die DataRow als Datensatz ein (Spalten ohne Ausdruck; Spalten aus SkipColumnNameList und - mit blnSkipDBNullValIfColumnHasDefault -
    ''' DBNull-Werte von Spalten mit DB-Default (ExtendedProperty "HasDefault") werden ausgelassen). Primary-Key-Wert wie bei der Name/Wert-Form;
    ''' eine AutoIncrement-Spalte bei NotDefined gilt als DBAutoVal.
    ''' </summary>
    ''' <param name="blnSetInsertedIdValues">den neuen Primary-Key-Wert in die Row schreiben</param>
    ''' <param name="blnSyncDataRowToDBValuesAfterIns">danach die Row aus der DB nachladen (Defaults)</param>
    ''' <param name="blnDoAcceptChanges">danach AcceptChanges auf der Row</param>
    ''' <returns>den Primary-Key-Wert des neuen Datensatzes oder Nothing bei Fehler</returns>
    <ComVisible(False)>
    Public Overloads Shared Function InsertRecordToDB(ByVal cnn As DbConnection, ByVal dr As DataRow, Optional ByVal strTblName As String = "",
                                                      Optional ByVal intPrimKeyFldValueGenMode As PrimKeyFldValueGenModeEnum = PrimKeyFldValueGenModeEnum.NotDefined,
                                                      Optional ByVal strPrimKeyFldName As String = "",
                                                      Optional ByVal blnSkipDBNullValIfColumnHasDefault As Boolean = True,
                                                      Optional ByVal SkipColumnNameList As List(Of String) = Nothing,
                                                      Optional ByVal blnSetInsertedIdValues As Boolean = True,
                                                      Optional ByVal blnSyncDataRowToDBValuesAfterIns As Boolean = False,
                                                      Optional ByVal blnDoAcceptChanges As Boolean = False,
                                                      Optional ByVal intExHandlingMode As clsErrHandler.ExHandlingModeEnum = clsErrHandler.ExHandlingModeEnum.Show,
                                                      Optional ByRef exRet As Exception = Nothing,
                                                      Optional ByVal ta As DbTransaction = Nothing) As Object
        Dim lstNamesValues As New List(Of Object)
        Try
            Dim dt As DataTable = dr.Table
            If dt Is Nothing Then Throw New Exception("Die übergebene DataRow ist keiner DataTable zugeordnet!")
            If String.IsNullOrEmpty(strTblName) Then strTblName = dt.TableName
            If String.IsNullOrEmpty(strPrimKeyFldName) AndAlso dt.PrimaryKey.Length = 1 Then strPrimKeyFldName = dt.PrimaryKey(0).ColumnName
            Dim colPk As DataColumn = If(String.IsNullOrEmpty(strPrimKeyFldName), Nothing, dt.Columns(strPrimKeyFldName))
            If colPk IsNot Nothing AndAlso colPk.AutoIncrement AndAlso intPrimKeyFldValueGenMode = PrimKeyFldValueGenModeEnum.NotDefined Then
                intPrimKeyFldValueGenMode = PrimKeyFldValueGenModeEnum.DBAutoVal
            End If
            For Each dc As DataColumn In dt.Columns
                If Not String.IsNullOrEmpty(dc.Expression) Then Continue For
                If SkipColumnNameList IsNot Nothing AndAlso SkipColumnNameList.Contains(dc.ColumnName) AndAlso dc IsNot colPk Then Continue For
                Dim objVal As Object = dr(dc)
                If objVal Is DBNull.Value AndAlso blnSkipDBNullValIfColumnHasDefault AndAlso dc IsNot colPk AndAlso
                   dc.ExtendedProperties.ContainsKey("HasDefault") AndAlso CBool(dc.ExtendedProperties("HasDefault")) Then Continue For
                lstNamesValues.Add(dc.ColumnName)
                lstNamesValues.Add(objVal)
            Next
        Catch ex As Exception
            exRet = ex
            clsErrHandler.DisplayError(ex, "Table:" & strTblName, intExHandlingMode)
            Return Nothing
        End Try

        Dim objKey As Object = InsertRecordToDB(cnn, lstNamesValues.ToArray, strTblName, intPrimKeyFldValueGenMode, strPrimKeyFldName, intExHandlingMode, exRet, ta)
        If objKey Is Nothing Then Return Nothing
        Try
            If blnSetInsertedIdValues AndAlso Not String.IsNullOrEmpty(strPrimKeyFldName) AndAlso dr.Table.Columns.Contains(strPrimKeyFldName) Then
                Dim colPk As DataColumn = dr.Table.Columns(strPrimKeyFldName)
                Dim objColVal As Object = Convert.ChangeType(objKey, colPk.DataType, Globalization.CultureInfo.InvariantCulture)
                If Not Object.Equals(dr(colPk), objColVal) Then
                    Dim blnReadOnly As Boolean = colPk.ReadOnly
                    colPk.ReadOnly = False
                    dr(colPk) = objColVal
                    colPk.ReadOnly = blnReadOnly
                End If
            End If
            If blnSyncDataRowToDBValuesAfterIns AndAlso Not String.IsNullOrEmpty(strPrimKeyFldName) Then
                SyncDataRowToDBValues(cnn, dr, strTblName, strPrimKeyFldName, ta:=ta)
            End If
            If blnDoAcceptChanges AndAlso dr.RowState <> DataRowState.Detached Then dr.AcceptChanges()
        Catch ex As Exception
            exRet = ex
            clsErrHandler.DisplayError(ex, "Table:" & strTblName, intExHandlingMode)
        End Try
        Return objKey
    End Function

    Private Shared Sub SetListValue(lstNames As List(Of String), lstValues As List(Of Object), intIdx As Integer, strName As String, objVal As Object)
        If intIdx >= 0 Then
            lstValues(intIdx) = objVal
        Else
            lstNames.Add(strName)
            lstValues.Add(objVal)
        End If
    End Sub

    ''' <summary>
    ''' Tabellenname in eckigen Klammern, je Teil bei "schema.tabelle".
    ''' </summary>
    Private Shared Function QuoteTblName(strTblName As String) As String
        If strTblName.StartsWith("[") Then Return strTblName
        Return "[" & String.Join("].[", strTblName.Split("."c)) & "]"
    End Function

    ''' <summary>
    ''' Liste der im Netzwerk sichtbaren SQL-Server-Instanzen (SqlDataSourceEnumerator) oder Nothing bei Fehler.
    ''' </summary>
    Public Function GetSQLSrvInstancesTbl() As DataTable

        Dim dtblSources As DataTable = Nothing

        Try
            ' Discovery depends on the SQL Server Browser service answering on the network, so the
            ' result may be incomplete or differ from call to call.
            Dim sqlServers As System.Data.Sql.SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance
            dtblSources = sqlServers.GetDataSources
            Return dtblSources
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try

    End Function

#End Region

#Region "DataSet-Funktionen, DLookup mit DBNull-Ersatz, Tabellen-Editor"

    ''' <summary>
    ''' Entfernt die Systemspalten einer Tabelle: die Zeilenversions-Spalten der Migrationswerkzeuge (SSMA_TimeStamp, upsize_ts),
    ''' mit blnAlsoAllReadOnlyBinaryColumns auch jede andere schreibgeschützte Byte()-Spalte (rowversion/timestamp).
    ''' Solche Spalten lassen sich weder einfügen noch ändern.
    ''' </summary>
    ''' <returns>Anzahl entfernter Spalten</returns>
    Public Shared Function RemoveTblSysColumns(ByVal dt As DataTable, Optional ByVal blnAlsoAllReadOnlyBinaryColumns As Boolean = False) As Integer
        Dim lstRemove As New List(Of String)
        For Each dc As DataColumn In dt.Columns
            Dim blnSys As Boolean = dc.ColumnName.Equals("SSMA_TimeStamp", StringComparison.OrdinalIgnoreCase) OrElse dc.ColumnName.Equals("upsize_ts", StringComparison.OrdinalIgnoreCase)
            If Not blnSys AndAlso blnAlsoAllReadOnlyBinaryColumns Then blnSys = dc.ReadOnly AndAlso dc.DataType Is GetType(Byte())
            If blnSys Then lstRemove.Add(dc.ColumnName)
        Next
        For Each strCol As String In lstRemove
            RemoveTableColumn(dt, strCol, True)
        Next
        Return lstRemove.Count
    End Function

    ''' <summary>
    ''' Name einer Relation aus Eltern- und Kindspalte: "Eltern.Feld-Kind.Feld".
    ''' </summary>
    Public Shared Function GetRelAutoName(ByVal strParentTblName As String, ByVal strParentFldName As String, ByVal strChildTblName As String, ByVal strChildFldName As String) As String
        Return strParentTblName & "." & strParentFldName & "-" & strChildTblName & "." & strChildFldName
    End Function

    Public Shared Function TableExistsInDataSet(ByVal ds As DataSet, ByVal strTblName As String) As Boolean
        Return ds IsNot Nothing AndAlso ds.Tables.Contains(strTblName)
    End Function

    ''' <summary>
    ''' Tabellennamen des DataSets in dessen Reihenfolge.
    ''' </summary>
    Public Shared Function GetDataSetTableLNameList(ByVal ds As DataSet) As List(Of String)
        Dim lst As New List(Of String)
        For Each dt As DataTable In ds.Tables
            lst.Add(dt.TableName)
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Fügt dem DataSet eine Relation Eltern.Feld -> Kind.Feld hinzu (Name leer: GetRelAutoName); mit blnCreateConstraints
    ''' erhält ihr ForeignKeyConstraint die Update-, Delete- und AcceptReject-Regel.
    ''' </summary>
    ''' <returns>die neue Relation oder Nothing bei Fehler</returns>
    Public Shared Function AddRelationToDataSet(ByVal ds As DataSet, ByVal strParentTblName As String, ByVal strParentFldName As String,
                                                ByVal strChildTblName As String, ByVal strChildFldName As String,
                                                Optional ByVal intUpdateRule As Rule = Rule.Cascade, Optional ByVal intDeleteRule As Rule = Rule.Cascade,
                                                Optional ByVal strRelName As String = "", Optional ByVal blnCreateConstraints As Boolean = True,
                                                Optional ByVal intAcceptRejectRule As AcceptRejectRule = AcceptRejectRule.None,
                                                Optional ByVal blnNested As Boolean = False) As DataRelation
        Try
            If String.IsNullOrEmpty(strRelName) Then strRelName = GetRelAutoName(strParentTblName, strParentFldName, strChildTblName, strChildFldName)
            Dim rel As New DataRelation(strRelName, ds.Tables(strParentTblName).Columns(strParentFldName), ds.Tables(strChildTblName).Columns(strChildFldName), blnCreateConstraints)
            ds.Relations.Add(rel)
            If rel.ChildKeyConstraint IsNot Nothing Then
                rel.ChildKeyConstraint.UpdateRule = intUpdateRule
                rel.ChildKeyConstraint.DeleteRule = intDeleteRule
                rel.ChildKeyConstraint.AcceptRejectRule = intAcceptRejectRule
            End If
            rel.Nested = blnNested
            Return rel
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, strParentTblName & "." & strParentFldName & "-" & strChildTblName & "." & strChildFldName)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Entfernt die ForeignKey- (blnForeignKeys) und/oder Unique-Constraints (blnUniqueConstraints, ohne Primary Keys) aller Tabellen des DataSets.
    ''' Die Relationen bleiben, ohne Constraint.
    ''' </summary>
    ''' <returns>die entfernten Constraints (zum Wiederherstellen mit AddContraintsToDataSet)</returns>
    Public Shared Function RemoveConstraintsFromDataSet(ByVal ds As DataSet, Optional ByVal blnForeignKeys As Boolean = True, Optional ByVal blnUniqueConstraints As Boolean = False) As List(Of Constraint)
        Dim lstRemoved As New List(Of Constraint)
        If blnForeignKeys Then
            For Each dt As DataTable In ds.Tables
                For Each c As Constraint In dt.Constraints.Cast(Of Constraint).ToList
                    If TypeOf c Is ForeignKeyConstraint Then
                        dt.Constraints.Remove(c)
                        lstRemoved.Add(c)
                    End If
                Next
            Next
        End If
        If blnUniqueConstraints Then
            For Each dt As DataTable In ds.Tables
                For Each c As Constraint In dt.Constraints.Cast(Of Constraint).ToList
                    If TypeOf c Is UniqueConstraint AndAlso Not CType(c, UniqueConstraint).IsPrimaryKey AndAlso dt.Constraints.CanRemove(c) Then
                        dt.Constraints.Remove(c)
                        lstRemoved.Add(c)
                    End If
                Next
            Next
        End If
        Return lstRemoved
    End Function

    ''' <summary>
    ''' Fügt die Constraints wieder ihren Tabellen hinzu (Unique-Constraints zuerst). Ein Constraint, den die Daten verletzen, wird übergangen
    ''' und zurückgegeben; mit blnStopOnFirstError bricht die Schleife dann ab.
    ''' </summary>
    ''' <param name="blnWithDetails">True: je übergangenem Constraint eine Zeile mit Tabelle, Name und Fehlermeldung an strRet_Msg anhängen</param>
    ''' <returns>die Constraints, die nicht hinzugefügt werden konnten</returns>
    Public Shared Function AddContraintsToDataSet(ByVal ds As DataSet, ByVal lstConstraints As List(Of Constraint),
                                                  Optional ByVal blnStopOnFirstError As Boolean = False, Optional ByVal blnWithDetails As Boolean = True,
                                                  Optional ByRef strRet_Msg As String = "") As List(Of Constraint)
        Dim lstFailed As New List(Of Constraint)
        Dim lstOrdered As List(Of Constraint) = lstConstraints.OrderBy(Function(c) If(TypeOf c Is UniqueConstraint, 0, 1)).ToList
        For Each c As Constraint In lstOrdered
            Dim dt As DataTable = If(TypeOf c Is ForeignKeyConstraint, CType(c, ForeignKeyConstraint).Table, c.Table)
            Try
                If Not dt.Constraints.Contains(c.ConstraintName) Then dt.Constraints.Add(c)
            Catch ex As Exception
                lstFailed.Add(c)
                If blnWithDetails Then strRet_Msg &= dt.TableName & ": " & c.ConstraintName & ": " & ex.Message & vbCrLf
                If blnStopOnFirstError Then Exit For
            End Try
        Next
        Return lstFailed
    End Function

    ''' <summary>
    ''' Liest ein DataSet aus XML-Text (mit oder ohne eingebettetes Schema).
    ''' </summary>
    ''' <returns>das DataSet oder Nothing bei Fehler</returns>
    Public Shared Function LoadDataSetFromXmlString(ByVal strXml As String) As DataSet
        Try
            Dim ds As New DataSet
            Using sr As New IO.StringReader(strXml)
                ds.ReadXml(sr)
            End Using
            Return ds
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' SQL-Datum für den SQL-Server.
    ''' </summary>
    <ComVisible(False)>
    Public Shared Function CreateSQLDate(ByVal dtmDateIn As Date) As String
        Return CreateSQLDate(dtmDateIn, DBSysEnum.MSSQLServer)
    End Function

    ''' <summary>
    ''' Zeigt eine Tabelle der Datenbank (mit Filter und Sortierung) in frmDataGridEditorBasic zum Bearbeiten; die Schaltflächen
    ''' Neu/Speichern/Löschen folgen der Berechtigung intPermVal. Gespeichert wird über den Data-Manager des Formulars.
    ''' </summary>
    ''' <returns>das angezeigte Formular oder Nothing bei Fehler</returns>
    Public Function OpenTableEditorBasicAccessDB(ByVal cnn As DbConnection, ByVal strTblName As String,
                                                 Optional ByVal strFilter As String = "", Optional ByVal strSort As String = "",
                                                 Optional ByVal intPermVal As clsEnums.PermValEnum = clsEnums.PermValEnum.permVal_ReadOnly,
                                                 Optional ByVal strTitle As String = "") As frmDataGridEditorBasic
        Try
            ' A caller's own OleDb connection type is not this library's: open the Access file through CreateCnn.
            If GetDBSystemIDFromConnectionType(cnn) <> DBSysEnum.MSAccess Then cnn = CreateCnn(DBSysEnum.MSAccess, cnn.ConnectionString)
            Dim frm As New frmDataGridEditorBasic
            frm.Text = If(String.IsNullOrEmpty(strTitle), strTblName, strTitle)
            frm.lblTopLeft.Text = strTblName
            frm.DataMgr.Init(frm, clsDataMgr.DataBndObjTypeEnum.DataGridViewControl, cnn, frm.dgvMyGrid)
            If Not frm.DataMgr.SetData(strTblName, strFilter, Nothing, strTblName, "", SetDataTableColumDftValModeEnum.SetDBColulumnExprToExtendedProp, PrimKeyFldValueGenModeEnum.NotDefined, intPermVal) Then Return Nothing
            frm.DataMgr.BindAndFillDataGridView("$keepCurrent$", CType(-1, DataViewRowState), strSort, intPermVal)
            Dim blnAdd As Boolean = clsPermission.CheckPerm(intPermVal, clsEnums.permLvlEnum.permLvl_Add)
            Dim blnEdit As Boolean = clsPermission.CheckPerm(intPermVal, clsEnums.permLvlEnum.permLvl_Edit)
            Dim blnDel As Boolean = clsPermission.CheckPerm(intPermVal, clsEnums.permLvlEnum.permLvl_Delete)
            frm.dgvMyGrid.ReadOnly = Not (blnAdd OrElse blnEdit)
            frm.dgvMyGrid.AllowUserToAddRows = blnAdd
            frm.dgvMyGrid.AllowUserToDeleteRows = blnDel
            frm.EnableDataActionButtons(blnAdd, blnAdd OrElse blnEdit OrElse blnDel, blnDel, blnAdd OrElse blnEdit OrElse blnDel)
            frm.Show()
            Return frm
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, strTblName)
            Return Nothing
        End Try
    End Function

#End Region

End Class
