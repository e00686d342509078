' Keeps and queries the DTransVal mapping table, which pairs an external ID value of an external
' system with an internal ID value within a numbered context. Lookups in either direction first
' search rows of the given ExtSysID and can fall back to application-level rows, stored with
' ExtSysID=0 under the ExtApplID that Ext_Sys assigns to that system. Writers insert or update one
' mapping, rename internal values, and delete mappings by internal ID or when the internal record
' named in DTransContextDfn no longer exists. Further helpers read Ext_Sys and DTransContextDfn,
' parse per-system parameter XML and open a grid editor, all on a caller-supplied connection
' without state between calls.
Option Explicit On

Imports System.Windows.Forms
Imports TeldaRix

''' <summary>
''' ComClass exposes the public instance members to COM; COM clients cannot reach Shared members,
''' which is why several Shared functions below have instance wrappers whose names end in COM.
''' </summary>
<ComClass()>
Public Class clsDTrans
#Region "Öffentliche Member"
    ''' <summary>
    ''' Direction flags: ExportAndImport (3) equals Export (1) Or Import (2), so a value can be
    ''' tested bit by bit, and None (0) sets no bit.
    ''' </summary>
    Public Enum DTransDirectEnum As Integer
        None = 0
        Export = 1
        Import = 2
        ExportAndImport = 3
    End Enum
#End Region 'Öffentliche Member

#Region "Konstanten"
    ''' <summary>
    ''' Primary key column of DTransVal: SetDTransVal returns its value, DTransValExists looks it
    ''' up, and the editor registers it as the key of its data table.
    ''' </summary>
    Private Const conDTransValPrimKeyFldName As String = "DTValID"
    ''' <summary>
    ''' Table name handed to the generic read, insert, update and editor helpers; the hand-written
    ''' SQL strings in this class spell DTransVal literally instead.
    ''' </summary>
    Private Const conDTransValTblName As String = "DTransVal"
#End Region

    ''' <summary>
    ''' gibt den internen ID-Wert (als String) zu einem bestimmten externen ID-Wert in der DTransVal-Tabelle zurück
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection-Objekt</param>
    ''' <param name="intExtSysID">ausgewähltes externes System</param>
    ''' <param name="intContextID"></param>
    ''' <param name="strExtIDVal">externer ID-Wert</param>
    ''' <param name="blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID">gibt an, ob, wenn kein interner Wert für intExtSysID gefunden wird, geprüft werden soll, ob auf ApplID-Level ein interner ID-Wert gefunden wird.</param>
    ''' <param name="strRetIfNotFound">wenn nichts gefunden wurde: was zurückgeben</param>
    ''' <param name="strRetIfDBNull">wenn interner Wert NULL ist: was zurückgeben</param>
    ''' <param name="strRetThisFixVal">wenn angegeben, wird einfach dieser Wert zurückgegeben!!</param>
    ''' <param name="intRet_FoundOnLevel">[optional] Variable in welche die Ebene reingeschrieben wird, wo die Übersetzung
    ''' gefunden wurde. Bedeutung der Werte: 0=nicht gefunden (immer hier 0), 1=intExtSysID, 2=intExtApplID
    ''' </param>
    ''' <returns>interner ID-Wert als string</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDTransValIntID(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strExtIDVal As String, Optional ByVal blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID As Boolean = True, Optional ByVal strRetIfNotFound As String = "$NotFound$", Optional ByVal strRetIfDBNull As String = "$NULL$", Optional ByVal strRetThisFixVal As String = Nothing, Optional ByRef intRet_FoundOnLevel As Integer = 0) As String
        ' Resolves an external value to the internal one in up to two queries: first rows of
        ' intExtSysID, then, if nothing was found and the fallback flag is set, application-level
        ' rows with ExtSysID=0 and the ExtApplID of that system. The result is IntID as text,
        ' strRetIfNotFound when no row matched, strRetIfDBNull when the matching IntID is NULL, or
        ' $ERROR$ after an exception has been shown to the user.
        Dim strSQL As String = ""
        Dim strIntID As Object = Nothing
        Dim strRet As String = ""

        Dim strColName As String = ""
        Dim strCrit As String = ""
        Dim intExtApplID As Integer

        Try
            ' Any non-Nothing fixed value, even an empty string, is returned unchanged without
            ' touching the database, and intRet_FoundOnLevel keeps whatever the caller passed in.
            If Not (strRetThisFixVal Is Nothing) Then
                GetDTransValIntID = strRetThisFixVal
                Exit Function
            End If

            '---------------------------------------------------------------------
            'Interne ID zu übergebener externer ID suchen (auf Datenbank-System-Ebene)
            strColName = "IntID"
            ' Nothing searches for rows whose ExtID is NULL, because an = comparison against NULL
            ' matches no row in SQL.
            If strExtIDVal Is Nothing Then
                strCrit = "ExtID IS NULL"
            Else
                ' The external value is embedded as an SQL text literal built by CreateSQLText, so
                ' the match depends on the exact stored text.
                strCrit = "ExtID=" & clsDataSQLTools.CreateSQLText(strExtIDVal, "NULL")
            End If

            ' Example: system 7, a context numbered 4 and external value ABC give SELECT IntID
            ' FROM DTransVal WHERE ExtSysID=7 AND ContextID=4 AND ExtID= followed by the ABC
            ' literal; EnumValToNumString writes the enum as its number.
            strSQL = "SELECT " & strColName & " FROM DTransVal" & _
                            " WHERE ExtSysID=" & intExtSysID.ToString & _
                            " AND ContextID=" & clsEnums.EnumValToNumString(intContextID) & _
                            " AND " & strCrit

            ' The branches below treat Nothing from DLookup as no matching row and DBNull.Value as
            ' a row whose IntID is NULL, and keep the two cases apart.
            strIntID = clsDataSQLTools.DLookup(cnn, strSQL)

            If strIntID Is Nothing Then
                strRet = strRetIfNotFound
            ElseIf strIntID Is DBNull.Value Then
                strRet = strRetIfDBNull
            Else
                strRet = strIntID.ToString
            End If

            ' The fallback is decided by comparing the text result with the not-found marker, so a
            ' stored IntID exactly equal to strRetIfNotFound is handled like a missing row and
            ' also starts the application-level search; a NULL hit counts as found on level 1.
            If strRet.Equals(strRetIfNotFound, StringComparison.Ordinal) Then
                If blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID Then
                    ' Example: system 7 belonging to application 3 leads to a second query with
                    ' ExtApplID=3 AND ExtSysID=0, the same context and the same ExtID condition;
                    ' the query runs with whatever ExtApplID the helper returns.
                    intExtApplID = GetExtApplID_FromExtSysID(cnn, intExtSysID)

                    'Interne ID zu übergebener externer ID suchen (auf Datensbank-Applikations-Ebene)
                    strSQL = "SELECT " & strColName & " FROM DTransVal" & _
                                        " WHERE ExtApplID=" & intExtApplID.ToString & _
                                        " AND ExtSysID=0" & _
                                        " AND ContextID=" & clsEnums.EnumValToNumString(intContextID) & _
                                        " AND " & strCrit

                    strIntID = clsDataSQLTools.DLookup(cnn, strSQL)

                    ' A miss on this level leaves intRet_FoundOnLevel untouched, since it is
                    ' written only on a hit, so a caller reusing a variable should reset it to 0
                    ' before the call.
                    If strIntID Is Nothing Then
                        strRet = strRetIfNotFound
                    ElseIf strIntID Is DBNull.Value Then
                        strRet = strRetIfDBNull
                        intRet_FoundOnLevel = 2
                    Else
                        strRet = strIntID.ToString
                        intRet_FoundOnLevel = 2
                    End If
                End If
            Else
                'Wert wird auf Datenbank-Systemebene gefunden
                intRet_FoundOnLevel = 1
            End If

            GetDTransValIntID = strRet

        Catch ex As Exception
            ' Errors are shown through clsErrHandler and reported as the text $ERROR$ instead of
            ' being rethrown, so callers have to test the returned string; it cannot be told apart
            ' from a stored IntID of the same text.
            Call clsErrHandler.DisplayError(ex, "")
            GetDTransValIntID = "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' gibt den externen ID-Wert (als String) zu einem bestimmten internen ID-Wert in der DTransVal-Tabelle zurück
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection-Objekt</param>
    ''' <param name="intExtSysID">ausgewähltes externes System</param>
    ''' <param name="intContextID"></param>
    ''' <param name="strIntIDVal">interner ID-Wert (String)</param>
    ''' <param name="blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID">gibt an, ob, wenn kein interner Wert für intExtSysID gefunden wird, geprüft werden soll, ob auf ApplID-Level ein interner ID-Wert gefunden wird.</param>
    ''' <param name="strRetIfNotFound">wenn nichts gefunden wurde: was zurückgeben</param>
    ''' <param name="strRetIfDBNull">wenn interner Wert NULL ist: was zurückgeben</param>
    ''' <param name="strRetThisFixVal">wenn angegeben, wird einfach dieser Wert zurückgegeben!!</param>
    ''' <param name="intRet_FoundOnLevel">[optional] Variable in welche die Ebene reingeschrieben wird, wo die Übersetzung
    ''' gefunden wurde. Bedeutung der Werte: 0=nicht gefunden (immer hier 0), 1=intExtSysID, 2=intExtApplID
    ''' </param>
    ''' <returns>externer ID-Wert als string</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDTransValExtID(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strIntIDVal As String, Optional ByVal blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID As Boolean = True, Optional ByVal strRetIfNotFound As String = "$NotFound$", Optional ByVal strRetIfDBNull As String = "$NULL$", Optional ByVal strRetThisFixVal As String = Nothing, Optional ByRef intRet_FoundOnLevel As Integer = 0) As String
        ' Mirror of GetDTransValIntID in the other direction: it matches on IntID and returns
        ' ExtID, with the same two levels, return markers, fixed-value short cut, level output and
        ' $ERROR$ result.
        Dim strSQL As String = ""
        Dim strExtID As Object = Nothing
        Dim strRet As String = ""

        Dim strColName As String = ""
        Dim strCrit As String = ""
        Dim intExtApplID As Integer

        Try
            If Not (strRetThisFixVal Is Nothing) Then
                GetDTransValExtID = strRetThisFixVal
                Exit Function
            End If

            '---------------------------------------------------------------------
            'Externe ID zu übergebener interner ID suchen (auf Datenbank-System-Ebene)
            strColName = "ExtID"
            ' A Nothing internal value searches IntID IS NULL rather than using an equality test.
            If strIntIDVal Is Nothing Then
                strCrit = "IntID IS NULL"
            Else
                strCrit = "IntID=" & clsDataSQLTools.CreateSQLText(strIntIDVal, "NULL")
            End If

            strSQL = "SELECT " & strColName & " FROM DTransVal" & _
                            " WHERE ExtSysID=" & intExtSysID.ToString & _
                            " AND ContextID=" & clsEnums.EnumValToNumString(intContextID) & _
                            " AND " & strCrit

            strExtID = clsDataSQLTools.DLookup(cnn, strSQL)

            If strExtID Is Nothing Then
                strRet = strRetIfNotFound
            ElseIf strExtID Is DBNull.Value Then
                strRet = strRetIfDBNull
            Else
                strRet = strExtID.ToString
            End If

            ' Unlike GetDTransValIntID this comparison ignores case, so with the default marker a
            ' stored ExtID such as $notfound$ is also treated as a miss and sends the search on to
            ' application level.
            If strRet.Equals(strRetIfNotFound, StringComparison.OrdinalIgnoreCase) Then
                If blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID Then
                    intExtApplID = GetExtApplID_FromExtSysID(cnn, intExtSysID)

                    'Externe ID zu übergebener interner ID suchen (auf Datenbank-Applikations-Ebene)
                    strSQL = "SELECT " & strColName & " FROM DTransVal" & _
                                        " WHERE ExtApplID=" & intExtApplID.ToString & _
                                        " AND ExtSysID=0" & _
                                        " AND ContextID=" & clsEnums.EnumValToNumString(intContextID) & _
                                        " AND " & strCrit

                    strExtID = clsDataSQLTools.DLookup(cnn, strSQL)

                    ' As in the internal lookup, level 2 is recorded only for a hit, whether the
                    ' found ExtID is a value or NULL; a miss leaves the variable as it was.
                    If strExtID Is Nothing Then
                        strRet = strRetIfNotFound
                    ElseIf strExtID Is DBNull.Value Then
                        strRet = strRetIfDBNull
                        intRet_FoundOnLevel = 2
                    Else
                        strRet = strExtID.ToString
                        intRet_FoundOnLevel = 2
                    End If
                End If
            Else
                'Wert wird auf Datenbank-Systemebene gefunden
                intRet_FoundOnLevel = 1
            End If

            GetDTransValExtID = strRet

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            GetDTransValExtID = "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' COM-kompatibler Wrapper für GetDTransValExtID
    ''' </summary>
    Public Function GetDTransValExtIDCOM(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strIntIDVal As String, Optional ByVal blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID As Boolean = True, Optional ByVal strRetIfNotFound As String = "$NotFound$", Optional ByVal strRetIfDBNull As String = "$NULL$", Optional ByVal strRetThisFixVal As Object = Nothing, Optional ByRef intRet_FoundOnLevel As Integer = 0) As String
        ' Instance wrapper for COM callers. strRetThisFixVal arrives as Object so it can be
        ' omitted; CStr turns Nothing into Nothing, which keeps the database lookup active, while
        ' any other value becomes the fixed result.
        Return GetDTransValExtID(cnn, intExtSysID, intContextID, strIntIDVal, blnGetValOnExtApplIDLevelIfNoEntryOnExtSysID, strRetIfNotFound, strRetIfDBNull, CStr(strRetThisFixVal), intRet_FoundOnLevel)
    End Function

    ''' <summary>
    ''' setzt einen Wert in die DTransVal-Tabelle
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection-Objekt</param>
    ''' <param name="intExtSysID">ausgewähltes externes System</param>
    ''' <param name="intContextID"></param>
    ''' <param name="strExtID">Übersetzungswert extern</param>
    ''' <param name="strIntID">Übersetzungswert intern</param>
    ''' <param name="strExtName">Übersetzungsname extern</param>
    ''' <param name="strIntName">Übersetzungsname intern</param>
    ''' <param name="strRem">Bemerkung zur Übersetzung</param>
    ''' <param name="blnUpdateWithNewIntIDifExists"></param>
    ''' <returns>Übersetzungs-Record-ID [DTValID] oder -1 (bei Fehler)</returns>
    ''' <remarks></remarks>
    Public Shared Function SetDTransVal(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strExtID As String, ByVal strIntID As String, Optional ByVal strExtName As String = Nothing, Optional ByVal strIntName As String = Nothing, Optional ByVal strRem As String = Nothing, Optional ByVal blnUpdateWithNewIntIDifExists As Boolean = True) As Integer
        ' Upserts one mapping identified by ExtSysID, ContextID and ExtID and returns its DTValID,
        ' or -1 after the error has been displayed. A new row stores the system's ExtApplID as
        ' well; an existing row is either updated with the new internal value, names, remark and
        ' ChangeDate, or, when updates are disallowed, accepted only if its IntID already equals
        ' strIntID.
        Try
            ' ExtApplID is fetched first because an inserted row carries it next to ExtSysID; an
            ' exception from this lookup ends the call with -1.
            Dim intExtApplID As Integer = GetExtApplID_FromExtSysID(cnn, intExtSysID)
            Dim strCrit As String
            Dim objValue As Object
            Dim oneRow As Data.DataRow

            ' The three optional texts pass through NullStr2Nothing before they are written, on
            ' insert and on update alike.
            strExtName = clsNullAndNothing.NullStr2Nothing(strExtName)
            strIntName = clsNullAndNothing.NullStr2Nothing(strIntName)
            strRem = clsNullAndNothing.NullStr2Nothing(strRem)

            '--------------------------------------------------------------------------------------------------------------
            'Wenn Eintrag schon da, Prüfen, ob interner Wert übereinstimmt, wenn nein: updaten, wenn ja: nichts tun...
            strCrit = "ExtSysID=" & intExtSysID.ToString & _
                        " AND ContextID=" & clsEnums.EnumValToNumString(intContextID) & _
                        " AND ExtID=" & clsDataSQLTools.CreateSQLText(strExtID, "NULL")
            ' Existing rows are searched only on system level, so application-level rows with
            ' ExtSysID=0 are not considered unless intExtSysID itself is 0; when several rows
            ' match, only the first returned row is updated or checked.
            With clsDataSQLTools.GetDataTableByReader(cnn, conDTransValTblName, strCrit)
                If .Rows.Count = 0 Then
                    'Eintrag nicht vorhanden - erstellen...
                    Dim arrValues(15) As Object
                    arrValues(0) = "ExtApplID"
                    arrValues(1) = intExtApplID
                    arrValues(2) = "ExtSysID"
                    arrValues(3) = intExtSysID
                    arrValues(4) = "ContextID"
                    ' The context enum is stored as its Int32 number.
                    arrValues(5) = Convert.ToInt32(intContextID)
                    arrValues(6) = "ExtID"
                    arrValues(7) = strExtID
                    arrValues(8) = "IntID"
                    arrValues(9) = strIntID
                    arrValues(10) = "ExtName"
                    arrValues(11) = strExtName
                    arrValues(12) = "IntName"
                    arrValues(13) = strIntName
                    arrValues(14) = "Rem"
                    arrValues(15) = strRem

                    ' The key is generated automatically; the returned object is taken as the new
                    ' DTValID, and a Nothing result is turned into an exception so the caller
                    ' receives -1.
                    objValue = clsDataSQLTools.InsertRecordToDB(cnn, _
                                                                arrValues, _
                                                                conDTransValTblName, _
                                                                clsDataSQLTools.PrimKeyFldValueGenModeEnum.automatic, _
                                                                conDTransValPrimKeyFldName, _
                                                                clsErrHandler.ExHandlingModeEnum.ExcepUp, _
                                                                Nothing, _
                                                                Nothing)
                    If objValue Is Nothing Then
                        Throw New Exception("Error beim Einfügen des Datensatzes in die Mapping-Tabelle!")
                    End If

                    SetDTransVal = Convert.ToInt32(objValue)
                    Exit Function
                End If

                'Eintrag schon vorhanden...
                oneRow = .Rows(0)
            End With

            If blnUpdateWithNewIntIDifExists Then
                ' Update pairs as on insert, five columns: IntID, both names, the remark and
                ' ChangeDate stamped with the current time to the second; ExtApplID, ExtSysID,
                ' ContextID and ExtID stay as stored.
                Dim arrValues(9) As Object
                arrValues(0) = "IntID"
                arrValues(1) = strIntID
                arrValues(2) = "ExtName"
                arrValues(3) = strExtName
                arrValues(4) = "IntName"
                arrValues(5) = strIntName
                arrValues(6) = "Rem"
                arrValues(7) = strRem
                arrValues(8) = "ChangeDate"
                arrValues(9) = clsDateTime.GetDateTimeOnSecond(True)

                ' UpdateRecordToDB addresses the row by its DTValID; only an affected count of
                ' exactly 1 counts as success, any other count becomes an exception and thus -1.
                If clsDataSQLTools.UpdateRecordToDB(cnn, _
                                                     arrValues, _
                                                     conDTransValTblName, _
                                                     conDTransValPrimKeyFldName, _
                                                     oneRow(conDTransValPrimKeyFldName)) = 1 Then
                    SetDTransVal = CInt(oneRow(conDTransValPrimKeyFldName))
                    Exit Function
                Else
                    Throw New Exception("Error beim Update des Datensatzes in der Mapping-Tabelle!")
                End If
            Else
                'Eintrag schon vorhanden, kein Update des IntID-Wert da kein Update erlaubt wurde (blnUpdateWithNewIntIDifExists=False)
                'Prüfen, ob übergebener interne Wert mit der bestehenden Übersetzung übereinstimmt, wenn nicht Fehler...
                If oneRow("IntID").ToString.Equals(strIntID) Then
                    SetDTransVal = CInt(oneRow(conDTransValPrimKeyFldName))
                    Exit Function
                Else
                    Throw New Exception("Update des Datensatzes in der Mapping-Tabelle nötig, aber durch Parameter beim Funktionsaufruf nicht erlaubt.")
                End If

            End If

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex)
            SetDTransVal = -1
        End Try
    End Function

    ''' <summary>
    ''' Deletes every mapping of one context whose IntID equals strIntID, across all external
    ''' systems unless intOnlyForExtSysID is non-zero, and returns what ExecuteSqlText reports. On
    ''' an exception it returns intRetOnError without displaying anything; the same value is also
    ''' handed on to ExecuteSqlText.
    ''' </summary>
    Public Shared Function DeleteDTransValOnIntID(ByVal cnn As System.Data.Common.DbConnection, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strIntID As String, Optional ByVal intOnlyForExtSysID As Integer = 0, Optional ByVal intRetOnError As Integer = Integer.MinValue) As Integer
        Try
            Dim strSQL As String

            ' ToString("D") writes the enum as its decimal number, so a context numbered 4 gives
            ' ContextID=4.
            strSQL = "DELETE FROM DTransVal" & _
                        " WHERE ContextID=" & intContextID.ToString("D") & _
                        " AND IntID=" & clsDataSQLTools.CreateSQLText(strIntID, "NULL")

            ' 0 means no system filter, so system 0 cannot be targeted on its own; any other value
            ' adds an ExtSysID condition.
            If intOnlyForExtSysID <> 0 Then
                strSQL = strSQL & " AND ExtSysID=" & intOnlyForExtSysID.ToString

            End If

            DeleteDTransValOnIntID = clsDataSQLTools.ExecuteSqlText(cnn, strSQL, True, intRetOnError)

        Catch ex As Exception
            DeleteDTransValOnIntID = intRetOnError
        End Try
    End Function

    ''' <summary>
    ''' COM-kompatibler Wrapper for DeleteDTransValOnIntID
    ''' </summary>
    Public Function DeleteDTransValOnIntIDCOM(ByVal cnn As System.Data.Common.DbConnection, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strIntID As String, Optional ByVal intOnlyForExtSysID As Integer = 0, Optional ByVal intRetOnError As Integer = Integer.MinValue) As Integer
        ' Instance wrapper that lets COM clients reach the Shared delete; every argument passes
        ' through unchanged.
        Return DeleteDTransValOnIntID(cnn, intContextID, strIntID, intOnlyForExtSysID, intRetOnError)
    End Function

    ''' <summary>
    ''' prüft, ob übergebenen externer und interner Wert in DTransVal enthalten ist (wenn ja Rückgabe des DTValID-Wertes
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intContextID"></param>
    ''' <param name="strIntIDVal"></param>
    ''' <param name="strExtIDVal"></param>
    ''' <param name="intExtSysID"></param>
    ''' <returns>[DTValID] des existierenden Datensatzes oder -1 (bei Fehler) oder 0 [oder Nothing] (wenn Datensatz nicht existiert)</returns>
    ''' <remarks></remarks>
    Public Shared Function DTransValExists(ByVal cnn As System.Data.Common.DbConnection, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strIntIDVal As String, ByVal strExtIDVal As String, Optional ByVal intExtSysID As Integer = 0) As Integer
        ' Looks up the DTValID of a mapping by context, internal and external value and optionally
        ' one system. Each value has three modes: Nothing requires NULL, an empty string leaves
        ' that column unfiltered, any other text must match. Example: context 4, internal 12,
        ' external empty and system 0 give ContextID=4 AND IntID= the 12 literal, which matches
        ' such a row in any system.
        Dim strColname As String = ""
        Dim strSQl As String = ""
        Dim strCrit As String = ""

        Try
            strColname = conDTransValPrimKeyFldName

            strCrit = "ContextID=" & intContextID.ToString("D")

            If strIntIDVal Is Nothing Then
                strCrit = strCrit & " AND IntID IS NULL"
            ElseIf strIntIDVal.Length > 0 Then
                strCrit = strCrit & " AND IntID=" & clsDataSQLTools.CreateSQLText(strIntIDVal)
            End If

            If strExtIDVal Is Nothing Then
                strCrit = strCrit & " AND ExtID IS NULL"
            ElseIf strExtIDVal.Length > 0 Then
                strCrit = strCrit & " AND ExtID=" & clsDataSQLTools.CreateSQLText(strExtIDVal)
            End If

            ' The system condition is put in front of the others; 0 means any system.
            If intExtSysID <> 0 Then
                strCrit = "ExtSysID=" & intExtSysID.ToString & " AND " & strCrit
            End If

            ' The trailing 0 corresponds to the documented 0 for a missing record, and CInt
            ' converts the found DTValID; when several rows match, one DTValID comes back, so a
            ' non-zero result proves existence but not uniqueness.
            DTransValExists = CInt(clsDataSQLTools.DLookup(strColname, _
                                                           "DTRansVal", _
                                                           strCrit, _
                                                           cnn, _
                                                           "", _
                                                           0))

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            ' -1 marks an error after it was displayed, distinct from 0 for a missing record.
            DTransValExists = -1
        End Try
    End Function

    ''' <summary>
    ''' COM-kompatibler Wrapper für DTransValExists
    ''' </summary>
    Public Function DTransValExistsCOM(ByVal cnn As System.Data.Common.DbConnection, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strIntIDVal As String, ByVal strExtIDVal As String, Optional ByVal intExtSysID As Integer = 0) As Integer
        ' Instance wrapper exposing DTransValExists to COM clients.
        Return DTransValExists(cnn, intContextID, strIntIDVal, strExtIDVal, intExtSysID)
    End Function

    ''' <summary>
    ''' ändert in der Tabelle DTransVal einen internen Wert (in allen Datensätzen)
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection-Objekt</param>
    ''' <param name="intContextID"></param>
    ''' <param name="strIntIDOld">alter int-Wert</param>
    ''' <param name="strIntIDNew">neuer int-Wert</param>
    ''' <param name="strIntName">[OPTIONAL] interner Name (wenn angegeben, wird der interne Name in allen betroffenen Datensätzen entsprechend abgeändert, ansonsten bleibt er gleich)</param>
    ''' <returns>Anzahl geänderten Datensätze; oder -1 bei Fehler</returns>
    ''' <remarks></remarks>
    Public Function UpdateDTransValIntVal(ByVal cnn As System.Data.Common.DbConnection, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, ByVal strIntIDOld As String, ByVal strIntIDNew As String, Optional ByVal strIntName As String = "") As Integer
        ' Renames an internal value within one context: every row whose IntID equals strIntIDOld
        ' gets strIntIDNew, whatever its external system, and IntName too when strIntName is not
        ' empty. It is an instance method and has no Try block of its own, and it returns the
        ' count from ExecuteSqlText.
        Dim strCrit As String = ""
        Dim strSQL As String = ""

        strCrit = "ContextID=" & intContextID.ToString("D") & _
                    " AND IntID=" & clsDataSQLTools.CreateSQLText(strIntIDOld)

        strSQL = "UPDATE DTransVal" & _
                    " SET IntID=" & clsDataSQLTools.CreateSQLText(strIntIDNew)

        ' An empty strIntName keeps the stored internal names as they are.
        If strIntName.Length <> 0 Then
            strSQL = strSQL & ", IntName=" & clsDataSQLTools.CreateSQLText(strIntName)
        End If

        ' Example: context 4, old 12, new 15 and name X give UPDATE DTransVal SET IntID= the 15
        ' literal, IntName= the X literal, then on a new line WHERE ContextID=4 AND IntID= the 12
        ' literal.
        strSQL = strSQL & vbNewLine & _
                    "WHERE " & strCrit

        UpdateDTransValIntVal = clsDataSQLTools.ExecuteSqlText(cnn, strSQL, True)
    End Function

    ''' <summary>
    ''' Zeigt Dialog mit wählbaren Eigenschaften eines externen Systems an
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intExtSysIDDft">Default-Wert für ExtSysID (wird einfach weitergegeben)</param>
    ''' <param name="strDiaTxt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetExtSysIDFromDialog(ByVal cnn As System.Data.Common.DbConnection, Optional ByVal intExtSysIDDft As Integer = 0, Optional ByVal strDiaTxt As String = "") As Integer?
        ' Lets the user pick an external system from the active systems other than 0, each shown
        ' with its application name and ordered by system name. The dialog result is cast to
        ' Integer?; OpenDTransValEditor treats a result without value as a cancelled choice, and
        ' intExtSysIDDft is only passed on as preselection.
        Dim strSQL As String
        Dim strSuchTxt As String
        Dim intDBSysID As clsDataSQLTools.DBSysEnum

        ' The database type is needed because CreateSQLBoolean formats the True literal for that
        ' type.
        intDBSysID = clsDataSQLTools.GetDBSystemIDFromConnectionType(cnn)

        strSQL = "SELECT Ext_Sys.ExtSysID, Ext_Sys.ExtSysBez As Ext_System, Ext_Appl.ExtApplBez AS Application" & _
                    " FROM Ext_Appl" & _
                        " INNER JOIN" & _
                            " Ext_Sys ON Ext_Appl.ExtApplID = Ext_Sys.ExtApplID" & _
                    " WHERE Ext_Sys.ExtSysID<>0 AND Ext_Sys.Active=" & clsDataSQLTools.CreateSQLBoolean(True, intDBSysID) & _
                    " ORDER BY ExtSysBez"

        ' An empty dialog text falls back to the standard prompt.
        strSuchTxt = CStr(IIf(Len(strDiaTxt) = 0, "Externes System auswählen", strDiaTxt))

        GetExtSysIDFromDialog = CType(clsToolsDiv.GetValueFromDialog(clsDataSQLTools.GetDataTableByReader(cnn, strSQL, , , , , , , "ExtSysID"), _
                                                                  strSuchTxt, _
                                                                  "Externes System auswählen", _
                                                                  "0", _
                                                                  intExtSysIDDft, _
                                                                  "0", _
                                                                  False), Nullable(Of Integer))
    End Function

    ''' <summary>
    ''' Returns the ExtApplID of a system from Ext_Sys; the lookup result goes straight through
    ''' CInt, so a lookup returning Nothing yields 0 and the application-level fallbacks then search
    ''' with ExtApplID=0.
    ''' </summary>
    Public Shared Function GetExtApplID_FromExtSysID(ByVal cnn As System.Data.Common.DbConnection, ByVal vExtSysID As Integer) As Integer
        GetExtApplID_FromExtSysID = CInt(clsDataSQLTools.DLookup(cnn, "SELECT ExtApplID" & _
                                                                         " FROM Ext_Sys" & _
                                                                         " WHERE ExtSysID=" & vExtSysID))
    End Function

    ''' <summary>
    ''' prüft ob übergebene externe System-ID vorhanden ist.
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intExtSysID">externe System-ID</param>
    ''' <returns>True wenn vorhanden, sonst False</returns>
    ''' <remarks></remarks>
    Public Shared Function ExtSysIDExists(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer) As Boolean
        ' Existence test by round trip: the lookup returns the ID itself when the row exists and
        ' otherwise the default -intExtSysID, which differs from the ID for any non-zero value.
        ' Example: 7 not present yields -7, so the result is False; for 0 the default is also 0,
        ' so the result is True whether or not a row exists.
        ExtSysIDExists = (intExtSysID = _
                 clsDataSQLTools.DLookup(cnn, _
                                              "SELECT ExtSysID" & _
                                                " FROM Ext_Sys" & _
                                                   " WHERE ExtSysID=" & intExtSysID.ToString, , intExtSysID * (-1)))
    End Function

    ''' <summary>
    ''' sucht entsprechenden Eintrag in DTransContextDfn für übergebenen Tabellennamen
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intDTransContextID"></param>
    ''' <returns>Tabellenname als String</returns>
    ''' <remarks></remarks>
    Public Shared Function GetTblNameFromDTransContextID(ByVal cnn As System.Data.Common.DbConnection, ByVal intDTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum) As String
        ' Reads the internal table name configured for a context in DTransContextDfn; an empty
        ' string is returned when no row matches.
        GetTblNameFromDTransContextID = CStr(clsDataSQLTools.DLookup(cnn, _
                                                                 "SELECT IntTblName" & _
                                                                   " FROM DTransContextDfn" & _
                                                                   " WHERE ContextID=" & intDTransContextID.ToString("D"), , ""))
    End Function

    ''' <summary>
    ''' sucht entsprechenden Eintrag in DTransContextDfn für übergebenen Feldnamen
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intDTransContextID"></param>
    ''' <returns>Feldname als String</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFldNameFromDTransContextID(ByVal cnn As System.Data.Common.DbConnection, ByVal intDTransContextID As PelneRexEnums.clsDTrans.DTransContextEnum) As String
        ' Same lookup for the internal field name of the context; empty when no row matches.
        GetFldNameFromDTransContextID = CStr(clsDataSQLTools.DLookup(cnn, _
                                                     "SELECT IntFldName" & _
                                                       " FROM DTransContextDfn" & _
                                                       " WHERE ContextID=" & intDTransContextID.ToString("D"), , ""))
    End Function

    ''' <summary>
    ''' Reverse lookup from an internal table name to its context number; both a missing row,
    ''' through the default 0, and a NULL ContextID come back as context 0.
    ''' </summary>
    Public Shared Function GetDTransContextIDFromTblName(ByVal cnn As System.Data.Common.DbConnection, ByVal strTblName As String) As PelneRexEnums.clsDTrans.DTransContextEnum
        Dim vRetVal As Object
        Dim vDftVal As Object

        vRetVal = clsDataSQLTools.DLookup(cnn, _
                                            "SELECT ContextID" & _
                                            " FROM DTransContextDfn" & _
                                            " WHERE IntTblName=" & clsDataSQLTools.CreateSQLText(strTblName, "NULL"), , 0)

        ' The default is built as the enum type so DBNull2Value has a value of the target type to
        ' put in place of DBNull.
        vDftVal = CType(0, PelneRexEnums.clsDTrans.DTransContextEnum)

        GetDTransContextIDFromTblName = CType(clsNullAndNothing.DBNull2Value(vRetVal, vDftVal), PelneRexEnums.clsDTrans.DTransContextEnum)
    End Function

    ''' <summary>
    ''' sucht für das ausgewählte externe System den Theme-Eintrag und gibt den Pfad der Importdefinitionsdatei zurück.
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intExtSysID"></param>
    ''' <param name="strTheme"></param>
    ''' <returns>Pfad zur Importdefinitionsdatei (wenn, und nur wenn, im Theme-Eintrag ein Child mit <ImpDfnFilePath>PFAD_ZUR_DATEI</ImpDfnFilePath> enthalten ist; ansonsten "") oder "$ERROR$" im Fehlerfall</returns>
    ''' <remarks></remarks>
    Public Shared Function GetImpDfnFilePathOnExtSysID(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer, ByVal strTheme As String) As String
        ' Reads the system's parameter XML from Ext_Sys.ExtSysParamXML and returns the text of
        ' ImpDfnFilePath under the theme whose Name child equals strTheme. An empty XML or a
        ' missing element gives an empty string; any exception, for instance from malformed XML,
        ' is displayed and gives $ERROR$.
        Try
            Dim strXMLText As String = CStr(clsDataSQLTools.DLookup(cnn, _
                                                                  "SELECT ExtSysParamXML" & _
                                                                    " FROM Ext_Sys" & _
                                                                    " WHERE ExtSysID=" & intExtSysID.ToString, , ""))
            Dim xmlDoc As Xml.XmlDocument
            Dim xmlEle As Xml.XmlElement

            If String.IsNullOrEmpty(strXMLText) Then Return ""

            xmlDoc = New Xml.XmlDocument
            xmlDoc.LoadXml(strXMLText)

            ' The path is relative to the document element, so the root's own name is not checked;
            ' expected shape is root, Import, ImpDfn, then Theme elements with a Name child and an
            ' ImpDfnFilePath child. strTheme sits inside single quotes in the XPath predicate, so
            ' a theme name containing a single quote makes the expression invalid and leads to
            ' $ERROR$; with several matching themes SelectSingleNode takes the first.
            xmlEle = CType(xmlDoc.DocumentElement.SelectSingleNode("Import/ImpDfn/Theme[Name='" & strTheme & "']/ImpDfnFilePath"), System.Xml.XmlElement)
            If Not (xmlEle Is Nothing) Then
                Return CStr(xmlEle.InnerText)
            End If

            Return ""

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            Return "$ERROR$"
        End Try
    End Function

    ''' <summary>
    ''' sucht für das ausgewählte externe System den Theme-Eintrag und gibt die List der gelisteten Post-Import-Processen zurück.
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intExtSysID"></param>
    ''' <param name="strTheme"></param>
    ''' <returns>Liste der Post-Import-Tasks</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPostImportProcessTblNameListOnExtSysID(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer, ByVal strTheme As String) As List(Of String)
        ' Same XML lookup as GetImpDfnFilePathOnExtSysID, but for PostImportProcessTblNameList,
        ' whose text is split into a list. Empty XML or a missing element gives an empty list,
        ' while an exception is displayed and returns Nothing, so callers have to handle both
        ' outcomes.
        Dim dftList As New List(Of String)

        Try
            Dim strXMLText As String = CStr(clsDataSQLTools.DLookup(cnn, _
                                                                  "SELECT ExtSysParamXML" & _
                                                                    " FROM Ext_Sys" & _
                                                                    " WHERE ExtSysID=" & intExtSysID.ToString, , ""))
            Dim xmlDoc As Xml.XmlDocument
            Dim xmlEle As Xml.XmlElement

            If String.IsNullOrEmpty(strXMLText) Then Return dftList

            xmlDoc = New Xml.XmlDocument
            xmlDoc.LoadXml(strXMLText)

            xmlEle = CType(xmlDoc.DocumentElement.SelectSingleNode("Import/ImpDfn/Theme[Name='" & strTheme & "']/PostImportProcessTblNameList"), System.Xml.XmlElement)


            If Not (xmlEle Is Nothing) Then
                ' Commas are turned into semicolons so either separator works: the text A, B;C is
                ' trimmed and split on semicolons into entries for A, B and C; the three True
                ' flags are passed as they stand to ValueListStringToList.
                dftList = clsString.ValueListStringToList(xmlEle.InnerText.Trim.Replace(",", ";"), ";", True, True, True)
                Return dftList
            Else
                Return dftList
            End If

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' sucht für das ausgewählte externe System den Theme-Eintrag und gibt die Liste der Feldnamen zurück, mit denen ZubDet anhand von TSDet vervollständigt wird.
    ''' </summary>
    ''' <param name="cnn"></param>
    ''' <param name="intExtSysID"></param>
    ''' <param name="strTheme"></param>
    ''' <returns>Liste der Feldnamen</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCompleteZubDetOnTSDetFldNameListOnExtSysID(ByVal cnn As System.Data.Common.DbConnection, ByVal intExtSysID As Integer, ByVal strTheme As String) As List(Of String)
        ' Same pattern for CompleteZubDetOnTSDetFldNameList: the element holds a comma or
        ' semicolon separated list of field names, or the placeholder $UseDft$ for a built-in
        ' list. Empty XML or a missing element gives an empty list, and an exception returns
        ' Nothing after being displayed.
        Dim dftList As New List(Of String)

        Try
            Dim strXMLText As String = CStr(clsDataSQLTools.DLookup(cnn, _
                                                                  "SELECT ExtSysParamXML" & _
                                                                    " FROM Ext_Sys" & _
                                                                    " WHERE ExtSysID=" & intExtSysID.ToString, , ""))
            Dim xmlDoc As Xml.XmlDocument
            Dim xmlEle As Xml.XmlElement

            If String.IsNullOrEmpty(strXMLText) Then Return dftList

            xmlDoc = New Xml.XmlDocument
            xmlDoc.LoadXml(strXMLText)

            xmlEle = CType(xmlDoc.DocumentElement.SelectSingleNode("Import/ImpDfn/Theme[Name='" & strTheme & "']/CompleteZubDetOnTSDetFldNameList"), System.Xml.XmlElement)


            If Not (xmlEle Is Nothing) Then
                Dim valStr As String = xmlEle.InnerText.Trim.Replace(",", ";")
                ' The placeholder check runs after trimming and comma replacement and ignores
                ' case, so $usedft$ with surrounding blanks also selects the built-in list, while
                ' $UseDft$ mixed with other names does not.
                If valStr.Equals("$UseDft$", StringComparison.OrdinalIgnoreCase) Then   'Prüfen ob Wert in XML-File auf "$UseDft$" gesetzt ist und abändern auf Standardliste, wenn ja
                    ' Built-in list of twenty field names, separated by semicolons like the
                    ' converted XML text.
                    valStr = "ZubKatID;STHerstPref;TLID;ApplB;ApplWID;ApplFID;ApplGID;ApplD;ApplDUnit;VolGesAnf;VolUnit;VolGesAbw;LblInfo;ApplZbhID;AutIdem;ZubMixPrdOrder;HaltbDat1;HaltbBed1;HaltbDat2;HaltbBed2"
                End If
                dftList = clsString.ValueListStringToList(valStr, ";", True, True, True)
                Return dftList
            Else
                Return dftList
            End If

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Löscht alle DTransVal-Records, welche keine Ensprechenden Kontext-Records mehr hat.
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection-Objekt</param>
    ''' <param name="intExtSysID">optional: externe System-ID wenn diese angegeben wird, wird nach diesem externen System das löschen eingeschränkt, ansonsten über alle externen Systeme durchgeführt</param>
    ''' <param name="strMoreCrit">[optional]: zustätzliches Kriterium zum einschränken der zu bearbeitenden Datensätze. Wenn angegegben wird dieses Kriterium einfach mittels AND angehängt.</param>
    ''' <param name="intDBSysID">[optional]: ID des Datenbanksystems</param>
    ''' <returns>Anzahl gelöschte Records oder -1er bei Fehler</returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteDTransValOnNotExistingContextRecords(ByVal cnn As System.Data.Common.DbConnection, Optional ByVal intExtSysID As Integer = 0, Optional ByVal strMoreCrit As String = "", Optional ByVal intDBSysID As clsDataSQLTools.DBSysEnum = Nothing) As Integer
        ' Runs the clean-up for each context listed in DTransContextDfn and adds up the results.
        ' The loop call binds to the per-context overload because its second argument is converted
        ' to the context enum, so this is not a recursion. A failing context adds its -1 to the
        ' sum, and this overload has no Try block of its own.
        Dim intCnnOpenRet As clsDataSQLTools.CnnOpenRetEnum
        Dim dtDTransContextDfn As System.Data.DataTable
        Dim intRetVal As Integer
        Dim oneRow As Data.DataRow

        '---------------------------------------------------------------------------------
        'Verbindung zur Datenbank herstellen
        intCnnOpenRet = clsDataSQLTools.OpenCnn(cnn)

        dtDTransContextDfn = clsDataSQLTools.GetDataTableByReader(cnn, "DTransContextDfn")

        intRetVal = 0
        For Each oneRow In dtDTransContextDfn.Rows
            intRetVal = intRetVal + DeleteDTransValOnNotExistingContextRecords(cnn, CType(oneRow("ContextID"), PelneRexEnums.clsDTrans.DTransContextEnum), intExtSysID, strMoreCrit, intDBSysID)
        Next oneRow

        Call clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, intCnnOpenRet)

        Return intRetVal
    End Function

    ''' <summary>
    ''' Löscht alle DTransVal-Records, welche keine Ensprechenden Kontext-Records mehr hat.
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection-Objekt</param>
    ''' <param name="intContextID">Context-ID für welche dieses Löschen durchgeführt werden soll</param>
    ''' <param name="intExtSysID">[optional]: externe System-ID wenn diese angegeben wird, wird nach diesem externen System das löschen eingeschränkt, ansonsten über alle externen Systeme durchgeführt</param>
    ''' <param name="strMoreCrit">[optional]: zustätzliches Kriterium zum einschränken der zu bearbeitenden Datensätze. Wenn angegegben wird dieses Kriterium einfach mittels AND angehängt.</param>
    ''' <param name="intDBSysID">[optional]: ID des Datenbanksystems</param>
    ''' <returns>Anzahl gelöschte Records oder -1 bei Fehler</returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteDTransValOnNotExistingContextRecords(ByVal cnn As System.Data.Common.DbConnection, ByVal intContextID As PelneRexEnums.clsDTrans.DTransContextEnum, Optional ByVal intExtSysID As Integer = 0, Optional ByVal strMoreCrit As String = "", Optional ByVal intDBSysID As clsDataSQLTools.DBSysEnum = Nothing) As Integer
        ' Deletes DTransVal rows of one context whose IntID, converted to the data type configured
        ' in DTransContextDfn.IntValBDTID, no longer occurs in the configured internal table and
        ' field. Rows can be narrowed further by system and by strMoreCrit, which is appended as
        ' raw SQL. Returns the count from ExecuteSqlText, or -1 after displaying an error.
        Dim strSQLCmd As String = ""
        Dim strSQL_crit As String = ""
        Dim intIntBasDatTypID As clsBasDatTyp.BasDatTypEnum
        Dim strIntFldNameCast As String = ""
        Dim intCnnOpenRet As clsDataSQLTools.CnnOpenRetEnum

        Try
            ' The optional parameter's default is 0 (Nothing for an enum), and that value triggers
            ' detection of the database system from the connection type.
            If intDBSysID = Nothing Then intDBSysID = clsDataSQLTools.GetDBSystemIDFromConnectionType(cnn)
            Dim strIntTblName As String
            Dim strIntFldName As String
            Dim intRetVal As Integer

            '-----------------------------------------------------------------------------------------------------------
            'Verbindung zur Datenbank herstellen
            intCnnOpenRet = clsDataSQLTools.OpenCnn(cnn)

            '-----------------------------------------------------------------------------------------------------------
            With clsDataSQLTools.GetDataTableByReader(cnn, "DTransContextDfn", "ContextID=" & intContextID.ToString("D")).Rows(0)
                'Infos zu Interner Tabelle holen
                strIntTblName = CStr(.Item("IntTblName"))
                ' The With block reads the first DTransContextDfn row of the context; without such
                ' a row Rows(0) raises an exception and the result is -1, and CStr on a NULL table
                ' or field name fails the same way.
                strIntFldName = CStr(.Item("IntFldName"))
                ' IntValBDTID decides below how the text in IntID is converted before it is
                ' compared with the internal key field.
                intIntBasDatTypID = CType(.Item("IntValBDTID"), clsBasDatTyp.BasDatTypEnum)
            End With

            '-----------------------------------------------------------------------------------------------------------
            'Abfrage auf DTransVal zusammenstellen
            strSQL_crit = "ContextID=" & intContextID.ToString("D")
            ' 0 means all systems; AppendSQLCrit joins the conditions with AND, giving for example
            ' ContextID=4 AND ExtSysID=7.
            If intExtSysID <> 0 Then
                strSQL_crit = clsDataSQLTools.AppendSQLCrit(strSQL_crit, "ExtSysID=" & intExtSysID.ToString("D"))
            End If
            If Not String.IsNullOrEmpty(strMoreCrit) Then
                strSQL_crit = clsDataSQLTools.AppendSQLCrit(strSQL_crit, strMoreCrit)
            End If

            ' Each supported database system gets its own conversion functions and DELETE form;
            ' any other system raises NotImplementedException, which is caught and gives -1.
            Select Case intDBSysID
                Case clsDataSQLTools.DBSysEnum.MsSQLserver
                    ' On SQL Server IntID is converted with CAST to int, datetime, bit or float,
                    ' while text and undefined types are compared as stored; the types with empty
                    ' branches leave strIntFldNameCast at its initial empty string.
                    Select Case intIntBasDatTypID
                        Case clsBasDatTyp.BasDatTypEnum.Int32
                            strIntFldNameCast = "CAST(IntID AS int)"
                        Case clsBasDatTyp.BasDatTypEnum.Str
                            strIntFldNameCast = "IntID"
                        Case clsBasDatTyp.BasDatTypEnum.Date_or_Time
                            strIntFldNameCast = "CAST(IntID AS datetime)"
                        Case clsBasDatTyp.BasDatTypEnum.Boolean
                            strIntFldNameCast = "CAST(IntID AS bit)"
                        Case clsBasDatTyp.BasDatTypEnum.Currency, clsBasDatTyp.BasDatTypEnum.Double
                            strIntFldNameCast = "CAST(IntID AS float)"
                        Case clsBasDatTyp.BasDatTypEnum.Undefined
                            strIntFldNameCast = "IntID"
                        Case clsBasDatTyp.BasDatTypEnum.Char
                            'nix
                        Case clsBasDatTyp.BasDatTypEnum.String
                            'nix
                        Case clsBasDatTyp.BasDatTypEnum.Int16
                            'nix
                        Case clsBasDatTyp.BasDatTypEnum.Int64
                    End Select

                    ' SQL Server gets the DELETE DT FROM form, naming the derived table's alias as
                    ' the delete target.
                    strSQLCmd = "DELETE DT FROM "

                Case clsDataSQLTools.DBSysEnum.MsAccess
                    Select Case intIntBasDatTypID
                        ' Access uses its own conversion functions instead: CLng, CDate, CBool,
                        ' CDbl and CCur.
                        Case clsBasDatTyp.BasDatTypEnum.Int32
                            strIntFldNameCast = "CLng(IntID)"
                        Case clsBasDatTyp.BasDatTypEnum.Str
                            strIntFldNameCast = "IntID"
                        Case clsBasDatTyp.BasDatTypEnum.Date_or_Time
                            strIntFldNameCast = "CDate(IntID)"
                        Case clsBasDatTyp.BasDatTypEnum.Boolean
                            strIntFldNameCast = "CBool(IntID)"
                        Case clsBasDatTyp.BasDatTypEnum.Double
                            strIntFldNameCast = "CDbl(IntID)"
                        Case clsBasDatTyp.BasDatTypEnum.Currency
                            strIntFldNameCast = "CCur(IntID)"
                        Case clsBasDatTyp.BasDatTypEnum.Undefined
                            strIntFldNameCast = "IntID"
                        Case clsBasDatTyp.BasDatTypEnum.Char
                            'nix
                        Case clsBasDatTyp.BasDatTypEnum.String
                            'nix
                        Case clsBasDatTyp.BasDatTypEnum.Int16
                            'nix
                        Case clsBasDatTyp.BasDatTypEnum.Int64
                        Case Else
                            'Bei neuen Bas-Datentypen muss die oberen Cases hier ergänzt werden.
                    End Select

                    ' Access gets the plain DELETE FROM form over the same derived table.
                    strSQLCmd = "DELETE FROM "

                Case Else
                    Throw New NotImplementedException
            End Select

            ' Example on SQL Server with context 4, type Int32, internal table T and field F:
            ' DELETE DT FROM (SELECT CAST(IntID AS int) AS DTIntVal FROM DTransVal WHERE
            ' ContextID=4) AS DT, then on a new line WHERE NOT EXISTS(SELECT * FROM T WHERE
            ' F=DT.DTIntVal). IntID values are written as text literals in this class, and the
            ' conversion lets them be compared against a typed key field.
            strSQLCmd = strSQLCmd & _
                            "(SELECT " & strIntFldNameCast & " AS DTIntVal" & _
                                " FROM DTransVal " & _
                                " WHERE " & strSQL_crit & ")" & _
                            " AS DT" & vbNewLine

            strSQLCmd = strSQLCmd & _
                            "WHERE NOT EXISTS(SELECT *" & _
                                                " FROM " & strIntTblName & _
                                                " WHERE " & strIntFldName & "=DT.DTIntVal)"

            intRetVal = clsDataSQLTools.ExecuteSqlText(cnn, strSQLCmd, True)

            '-----------------------------------------------------------------------------------------------------------
            'Verbindung zur Datenbank wieder schliessen, wenn sie weder vorher offen war...
            Call clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, intCnnOpenRet)

            Return intRetVal

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex)
            ' The connection is closed on the error path as well, again only if this call opened
            ' it.
            Call clsDataSQLTools.CloseCnnIfOpenedBefore(cnn, intCnnOpenRet)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Öffnet eine Dialogform zum Bearbeiten bzw. anzeigen der Tabelle DTransVal (Übersetzungstabelle).
    ''' </summary>
    ''' <param name="cnn">Datenbank-Connection-Objekt</param>
    ''' <remarks></remarks>
    Public Shared Function OpenDTransValEditor(ByVal cnn As System.Data.Common.DbConnection, _
                                                Optional ByVal strCrit As String = "", _
                                                Optional ByVal intExtSysIDDft As Integer = 0, _
                                                Optional ByVal intContextIDDft As Integer = 0, _
                                                Optional ByVal strExtIDDft As String = Nothing, _
                                                Optional ByVal strExtNameDft As String = Nothing, _
                                                Optional ByVal strIntIDDft As String = Nothing, _
                                                Optional ByVal strIntNameDft As String = Nothing _
                                               ) As frmDataGridEditorBasic
        ' Builds and shows a non-modal grid editor over DTransVal and returns the form. Without
        ' strCrit the user is led through dialogs: external system, filter mode, then an optional
        ' internal or external ID filter, and a cancelled step returns Nothing. A given strCrit
        ' skips every dialog and becomes the WHERE clause as it stands, and the Dft parameters
        ' preset column defaults for new grid rows.
        Dim mySelForm As New frmDataGridEditorBasic
        Dim ContextIDListStr As String
        Dim SqlStr As String
        Dim ContextIDList As New List(Of Object)

        Try
            If String.IsNullOrEmpty(strCrit) Then
                '----------------------------------------------------------------------------------------------------------------
                'Anzuzeigendes externes System auswählen
                Dim intExtSysID As Integer? = GetExtSysIDFromDialog(cnn, 0, "für welches externe System möchten Sie die Mappings anzeigen?")
                ' No value from the system dialog means the user cancelled, so no editor is
                ' opened.
                If Not intExtSysID.HasValue Then
                    Return Nothing
                End If
                ' Options are value and label pairs: 1 restricts to chosen contexts, 2 shows rows
                ' whose internal ID is mapped more than once, -1 shows all, and 1 is preselected;
                ' the Select below treats 0 and every unlisted value as cancel.
                Dim intFilterMode As Integer = CType(clsToolsDiv.GetValueFromDialog(New Object() {1, "Mappings bzgl. bestimmten Context(en) einschränken", _
                                                                                                  2, "Mehrfach-Mappings (mehrere externe ID's auf gleiche interne ID)", _
                                                                                                  -1, "Alle Mappings anzeigen"}, _
                                                                                  "Welche Mappings möchten Sie anzeigen?", _
                                                                                  "Mappings anzeigen...", 1), Integer)

                strCrit = "ExtSysID=" & intExtSysID.ToString

                Select Case intFilterMode
                    Case 0  'Cancel
                        Return Nothing
                    Case 1  'Mappings eines bestimmte(n) Context(e) anzeigen
                        ' Only contexts with ContextID>0 are offered, an extra row -1 labelled
                        ' !ALLE is added, and the view is sorted by name so the user can also pick
                        ' all contexts explicitly.
                        Dim tblContextDfn As DataTable = clsDataSQLTools.GetDataTableByReader(cnn, "SELECT ContextID, ContextName FROM DTransContextDfn WHERE ContextID>0")
                        Call tblContextDfn.Rows.Add(-1, "!ALLE")
                        tblContextDfn.DefaultView.Sort = "ContextName"
                        '-------------------------------------------------------------------------------------------------
                        'Anzuzeigende(n) Context(e) auswählen
                        ContextIDList = CType(clsToolsDiv.GetValueFromDialog(tblContextDfn, _
                                                                             "Möchten Sie nur einen bestimmten Context anzeigen? (Mehrfachauswahl möglich!)", _
                                                                              "Auf bestimmte(n) Übersetzungs-Context(e) filtern?", _
                                                                              "0", _
                                                                              Nothing, _
                                                                              "0", _
                                                                              True, _
                                                                              Nothing, _
                                                                               "ContextName"), _
                                                                          List(Of Object))
                        ' A Nothing list leaves the filter at system level only.
                        If Not (CType(ContextIDList, Object) Is Nothing) Then
                            'Filter nur erstellen, wenn Eintrag nicht in Liste..
                            If Not (ContextIDList.Contains(Convert.ToInt32(-1))) Then
                                ContextIDListStr = clsString.ListToValueListString(ContextIDList, ",", "", "")
                                strCrit = strCrit & " AND ContextID IN (" & ContextIDListStr & ")"
                            End If
                        End If

                    Case 2  'alle doppelten DWach anzeigen (mehrere externe ID's zur gleichen internen ID)
                        ' Correlated subquery: a row stays when its group of ExtSysID, ContextID
                        ' and IntID holds more than one row; the current criterion is copied
                        ' inside, so with system 7 the subquery also carries ExtSysID=7, and the
                        ' HAVING ties each group to the outer row's ContextID and IntID.
                        strCrit = strCrit & " AND (((DTransVal.[ExtSysID]) IN (SELECT [ExtSysID] FROM [DTransVal] As Tmp WHERE " & strCrit & " GROUP BY [ExtSysID], [ContextID], [IntID] HAVING Count(*)>1 " & " And " & "[ContextID] = [DTransVal].[ContextID]" & " And " & "[IntID] = [DTransVal].[IntID])))"

                    Case -1 'ALLE anzeigen
                    Case Else
                        Return Nothing
                End Select

                '----------------------------------------------------------------------------------------------------------------
                'Auf interner oder Ext-ID-Wert filtern...
                Dim IntExtIDFilterValStr As String = ""
                Dim IntExtIDFilterValComparisonOpStr As String = " = "
                ' Second, optional filter: 0 none, 1 on IntID, 2 on ExtID, with 0 preselected.
                Dim intIntExtIDFilterMode As Integer = CType(clsToolsDiv.GetValueFromDialog(New Object() {0, "Nein - kein Filter - alle anzeigen", _
                                                                                                          1, "Nach INTERNEM ID-Wert filtern", _
                                                                                                          2, "Nach EXTERNEM ID-Wert filtern"}, _
                                                                                          "Nach einem bestimmen Mapping suchen / filtern?", _
                                                                                          "Filtern", 0), Integer)
                If intIntExtIDFilterMode <> 0 Then
                    'Filterwert abfragen und prüfen
                    IntExtIDFilterValStr = CStr(InputBox("Bitte geben Sie den Wert für den " & If(intIntExtIDFilterMode = 1, "internen", "externen") & " Wert an, nach " & _
                                                                "dem gefiltert werden soll." & vbNewLine & _
                                                                "(ggf. * als Jokerzeichen)"))
                    ' An empty input, which is also what a cancelled InputBox returns, switches
                    ' the filter off.
                    If String.IsNullOrEmpty(IntExtIDFilterValStr) Then intIntExtIDFilterMode = 0
                    ' An asterisk becomes the SQL wildcard %, and any % then selects LIKE instead
                    ' of =: input 12* with mode 1 becomes IntID LIKE the literal 12%.
                    If IntExtIDFilterValStr.Contains("*") Then IntExtIDFilterValStr = IntExtIDFilterValStr.Replace("*", "%")

                    'Passenden Operator auswählen
                    If IntExtIDFilterValStr.Contains("%") Then
                        IntExtIDFilterValComparisonOpStr = " LIKE "
                    Else
                        IntExtIDFilterValComparisonOpStr = " = "
                    End If
                    Select Case intIntExtIDFilterMode
                        Case 1  'Nach interner ID filtern
                            strCrit = strCrit & " AND IntID" & IntExtIDFilterValComparisonOpStr & clsDataSQLTools.CreateSQLText(IntExtIDFilterValStr, "NULL")
                        Case 2  'Nach externer ID filtern
                            strCrit = strCrit & " AND ExtID" & IntExtIDFilterValComparisonOpStr & clsDataSQLTools.CreateSQLText(IntExtIDFilterValStr, "NULL")
                    End Select
                End If
            End If

            ' Example: system 7 with contexts 3 and 5 gives SELECT DTValID, ... FROM DTransVal
            ' WHERE ExtSysID=7 AND ContextID IN (3,5) ORDER BY ExtSysID, ContextID, ExtID.
            SqlStr = "SELECT DTValID, ExtApplID, ExtSysID, ContextID, ExtID, ExtName, IntID, IntName, Rem, InsDate, ChangeDate" & _
                            " FROM DTransVal"
            If Not (String.IsNullOrEmpty(strCrit)) Then
                SqlStr = SqlStr & " WHERE " & strCrit
            End If
            SqlStr = SqlStr & " ORDER BY ExtSysID, ContextID, ExtID"

            'DataManager initialisieren (für allgemeine Datenmanagerobjekt-Routinen
            mySelForm.DataMgr.Init(mySelForm, clsDataMgr.DataBndObjTypeEnum.DataGrid, cnn, mySelForm.dgvMyGrid)
            'DataManagement-Tabelle mit Daten belegen.
            Call mySelForm.DataMgr.SetData(SqlStr, , , conDTransValTblName, conDTransValPrimKeyFldName, clsDataSQLTools.SetDataTableColumDftValModeEnum.KeepEmptyAsDBNull)
            'ID-Spalte (Primärschlüsselspalte)(read-only) kann zwar bearbeitet... SOLLTE aber nicht verändert werden
            mySelForm.DataMgr.MyDataTable.Columns.Item(conDTransValPrimKeyFldName).ReadOnly = False

            'DataGrid in Form einbinden und Daten anzeigen
            Call mySelForm.DataMgr.BindAndFillDataGridView()

            'FK-Spalten (Fremdschlüsselspalten) in Form einbinden und Daten in ComboBoxen anzeigen
            Call clsDataGrid.AddComboBoxColumn(mySelForm.dgvMyGrid, "ExtApplID", "SELECT ExtApplID, ExtApplBez FROM Ext_Appl", cnn)
            ' ExtApplID, ExtSysID and ContextID are shown as combo boxes with names from Ext_Appl,
            ' Ext_Sys and DTransContextDfn; the context label is ContextName followed by table and
            ' field in parentheses, joined with +.
            Call clsDataGrid.AddComboBoxColumn(mySelForm.dgvMyGrid, "ExtSysID", "SELECT ExtSysID, ExtSysBez FROM Ext_Sys", cnn)
            Call clsDataGrid.AddComboBoxColumn(mySelForm.dgvMyGrid, "ExtSysID", "SELECT ExtSysID, ExtSysBez FROM Ext_Sys", cnn)
            Call clsDataGrid.AddComboBoxColumn(mySelForm.dgvMyGrid, "ContextID", "SELECT ContextID, ContextName + ' (' + IntTblName + '.' + IntFldName + ')' FROM DTransContextDfn", cnn)

            'Spalteneigenschaften richten:
            Call clsDataGrid.SetColumnsFontBold(mySelForm.dgvMyGrid, "ExtID;IntID")
            ' Both date columns use the date-and-time-with-seconds format and are then set
            ' read-only in the grid.
            Call clsDataGrid.SetColumnPrp(mySelForm.dgvMyGrid.Columns("InsDate"), , , clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateAndTimeWithSeconds, False))
            Call clsDataGrid.SetColumnPrp(mySelForm.dgvMyGrid.Columns("ChangeDate"), , , clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.DateAndTimeWithSeconds, False))
            Call clsDataGrid.SetColumnsBoundToFieldsReadOnly(mySelForm.dgvMyGrid, New List(Of String)(New String() {"InsDate", "ChangeDate"}))


            'Spalten / Dropdownboxen mit Werten auffüllen und ihnen Default-Werte zuordnen
            ' wenn nur ein Rec in Ext_Sys vorhanden (ausser ExtSysID=0): ExtSysID als Dft-Wert auswählen.
            If intExtSysIDDft = 0 Then
                ' With exactly one real system (ExtSysID<>0) and no default passed in, that system
                ' becomes the default for new rows.
                If clsDataSQLTools.CountRec(cnn, "Ext_Sys", "ExtSysID<>0") = 1 Then
                    intExtSysIDDft = CInt(clsDataSQLTools.DLookup(cnn, "SELECT ExtSysID FROM Ext_Sys WHERE ExtSysID<>0"))
                End If
            End If

            If intExtSysIDDft <> 0 Then
                Call mySelForm.DataMgr.SetDataGridViewColumnDftValue("ExtSysID", intExtSysIDDft)
                ' The matching ExtApplID is preset too, so new rows get system and application
                ' from the same Ext_Sys entry.
                Dim strExtApplID As Integer = clsDTrans.GetExtApplID_FromExtSysID(cnn, intExtSysIDDft)
                Call mySelForm.DataMgr.SetDataGridViewColumnDftValue("ExtApplID", strExtApplID)
            End If
            ' Each remaining default is applied only when given: 0 for the context and Nothing or
            ' an empty string for the texts mean no default.
            If (intContextIDDft <> 0) Then
                Call mySelForm.DataMgr.SetDataGridViewColumnDftValue("ContextID", intContextIDDft)
            End If
            If Not (String.IsNullOrEmpty(strExtIDDft)) Then
                Call mySelForm.DataMgr.SetDataGridViewColumnDftValue("ExtID", strExtIDDft)
            End If
            If Not (String.IsNullOrEmpty(strExtNameDft)) Then
                Call mySelForm.DataMgr.SetDataGridViewColumnDftValue("ExtName", strExtNameDft)
            End If
            If Not (String.IsNullOrEmpty(strIntIDDft)) Then
                Call mySelForm.DataMgr.SetDataGridViewColumnDftValue("IntID", strIntIDDft)
            End If
            If Not (String.IsNullOrEmpty(strIntNameDft)) Then
                Call mySelForm.DataMgr.SetDataGridViewColumnDftValue("IntName", strIntNameDft)
            End If

            mySelForm.lblTopLeft.Text = "Übersetzungs-Tabelle (Mappings) bearbeiten."

            ' Show opens the editor non-modally, so the method returns the open form to the
            ' caller.
            mySelForm.Show()

            'DataGrid wenn Recs geladen: Columns auto-resize, aber limitiert:
            If mySelForm.DataMgr.MyDataTable.Rows.Count > 0 Then
                ' Widths follow the displayed cells without headers, bounded by 50 and 200, and
                ' only when rows were loaded; this runs after Show because displayed cells are
                ' known only once the grid is on screen.
                Call clsDataGrid.AutoResizeColumsOnMinMaxWidth(mySelForm.dgvMyGrid, DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader, 50, 200)
            End If

            mySelForm.Select()

            Return mySelForm

        Catch ex As Exception
            Call clsErrHandler.DisplayError(ex)
            ' The form is returned even after an error, possibly only partly set up; Nothing is
            ' returned only for cancelled dialogs.
            Return mySelForm
        End Try
    End Function

End Class
