Imports System.Data.Common
Imports System.Text

Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsToolsDiv
Imports TeldaRix.clsString

''' <summary>
''' Helper-Klasse, zum Ändern von Werten in der Primärschlüsselspalte (oft Id genannt), WENN es einen Join gegen diese Spalte gibt!
''' </summary>
''' <remarks>Da eine Veränderung dieses Wertes bei laufendem Datenbetrieb immer sehr vorsichtig durchgeführt werden sollte, 
''' ist die Quellcodedokumentation teilw. so aufgebaut, dass sie auch als Zulassungs- oder Bedienungsvorgabe gelten kann.</remarks>
<ComClass()>
Public Class clsPrimKeyAutoValChanger
    ''' <summary>
    ''' [EINGABE] Ändert Primärschlüssel-Werte in einer Primärschlüsselspalte, für die es zugeordnete Foreign-keys gibt.
    ''' <br>Für jeden Satz werden Tabellenname, alter Wert, neuer Wert und OK (1 bzw. 0) durch Tabulatoren getrennt protokolliert.</br>
    ''' [RUECKGABE] Bei einem Fehler wird eine negative Zahl zurückgegeben, ansonsten die Anzahl der Zeilen, die mit neuen Werten versehen wurden.
    ''' </summary>
    ''' <param name="cnn">Die Verbindung zur Datenbank.</param>
    ''' <param name="strTblName">Der Name der zu bearbeitenden Tabelle.</param>
    ''' <param name="intMinBadAutoVal">Minimal auftretender nicht richtiger Wert für die Autonummer.</param>
    ''' <returns>Die Anzahl der Datensätze, in denen ein Wert aktualisiert wurde.</returns>
    ''' <param name="strColNameListExclude">Semikolon-getrennte Liste von Spalten, die beim Übertragen der Sätze ausgelassen werden.</param>    
    Function ChangePrimKeyAutoValue(ByVal cnn As DbConnection, ByVal strTblName As String, ByVal intMinBadAutoVal As Integer, Optional ByVal strColNameListExclude As String = "", Optional ByVal dtDBRel As DataTable = Nothing) As Integer
        Dim intWasOpenThenOpend As CnnOpenRetEnum
        Dim strPKColName As String = ""
        Dim strFilter As String = ""
        Dim strSearchSQL As String = ""
        Dim objSb As New StringBuilder
        Dim blnIdentityInsertOn As Boolean = False
        Try
            Dim dbType = GetDBSystemIDFromConnectionType(cnn)
            objSb.Append("TableName" & vbTab & "HighVal" & vbTab & "NewVal" & vbTab & "OK" & vbNewLine)
            intWasOpenThenOpend = OpenCnn(cnn)
            If dtDBRel Is Nothing Then
                dtDBRel = clsDBStructureInfo.GetDBRelationsTbl(cnn)
            End If
            ' Only relations whose parent is this table are used. A table that no foreign key
            ' points to is left unchanged and 0 is returned, while the Finally block still writes
            ' a log holding only the header line.
            Dim rws() As DataRow = dtDBRel.Select("PK_TABLE_NAME=" & CreateSQLText(strTblName, "NULL"))
            If rws.Length = 0 Then
                Return 0
            End If
            ' The key column is taken from the first relation row and is used for all relations of
            ' this table.
            strPKColName = rws(0)("PK_COLUMN_NAME")
            ' Ascending order keeps the moved rows in their relative order. With a threshold of
            ' 1000 and a highest lower key of 57, rows 1000 and 1003 become 58 and 59.
            strSearchSQL = "SELECT * FROM " & strTblName & " WHERE " & strPKColName & ">= " & intMinBadAutoVal.ToString() & " ORDER BY " & strPKColName
            ' Whole rows are loaded because each one is inserted again as a copy under its new
            ' key.
            Dim dtDat = GetDataTableByReader(cnn, strSearchSQL, , , strTblName)
            If Not String.IsNullOrEmpty(strColNameListExclude.Trim()) Then
                ' Listed columns are dropped from the copies before the insert. A name that is not
                ' in the table raises an error and the call returns -1.
                Dim clnNamesToExclude = ValueListStringToList(strColNameListExclude, ";", True, True, True)
                For Each strColName In clnNamesToExclude
                    dtDat.Columns.Remove(strColName)
                Next
            End If
            'bei einem SqlServer muss IDENTITY-INSERT eingeschaltet werden
            If dbType = clsDataSQLTools.DBSysEnum.MSSQLServer Then
                ' On SQL Server an explicit value can only go into an identity column while
                ' IDENTITY_INSERT is ON on this same connection, which is already open at this
                ' point.
                If Not EnableIdentityInsert(CType(cnn, Data.SqlClient.SqlConnection), strTblName, True) Then
                    Throw New Exception("INDETITY-INSERT konnte nicht aktiviert werden!" & vbCrLf & strTblName)
                End If
                blnIdentityInsertOn = True
            End If

            ' For each row the order is: insert the copy, repoint the foreign keys, delete the old
            ' row. This way referencing rows always have an existing parent.
            For Each objDr As DataRow In dtDat.Rows
                'Erledigungsstatus
                Dim blnOk As Boolean = False
                'OldBadIdVal - dieser wird E X T Z R A benötigt, um das Update durchführen zu können
                Dim intOldBadIdVal As Integer = objDr(strPKColName)
                'NewUsableIdVal
                Dim intNewGoodIdVal As Integer = DLookup(cnn, "SELECT MAX(" & strPKColName & ") FROM " & strTblName & " WHERE " & strPKColName & "<" & intMinBadAutoVal.ToString())
                intNewGoodIdVal += 1
                objDr(strPKColName) = intNewGoodIdVal
                ' The insert only counts as successful if it returns the new key value.
                Dim intRB As Integer = InsertRecordToDB(cnn, objDr, strTblName, PrimKeyFldValueGenModeEnum.userProvidedValues, strPKColName)
                If Not intRB.Equals(intNewGoodIdVal) Then
                    MsgBox("Error bei ID:" & intOldBadIdVal)
                Else
                    blnOk = True
                End If
                '---------------------------Fremdschlüssel-Update---------------------------

                If (blnOk) Then
                    For Each objDrJoin In rws
                        ' Sets each foreign key column from the old value to the new one. A count
                        ' of zero is accepted, since a row need not be referenced.
                        Dim intRD As Integer = UpdateRecordToDB(cnn, New Object() {objDrJoin("FK_COLUMN_NAME"), intNewGoodIdVal}, objDrJoin("FK_TABLE_NAME"), , Nothing, New Object() {objDrJoin("FK_COLUMN_NAME"), intOldBadIdVal})
                        If intRD < 0 Then
                            MsgBox("Error bei ID:" & intOldBadIdVal)
                            blnOk = False
                            Exit For
                        Else
                            blnOk = True
                        End If
                    Next
                End If
                '---------------------------------------------------------------------------

                If (blnOk) Then
                    ' The old row is deleted last. If nothing is deleted the row is logged with 0,
                    ' while the copy and the updated foreign keys stay in place.
                    Dim intRc As Integer = DeleteRecordInDB(cnn, strTblName, strPKColName, intOldBadIdVal)
                    If Not intRc > 0 Then
                        blnOk = False
                    End If
                End If
                If blnOk = True Then
                    ' Only rows that passed insert, update and delete are counted in the result.
                    ChangePrimKeyAutoValue += 1
                End If
                ' Convert.ToInt16 turns the flag into 1 or 0 for the OK column.
                objSb.Append(strTblName & vbTab & intOldBadIdVal.ToString() & vbTab & intNewGoodIdVal.ToString & vbTab & Convert.ToInt16(blnOk).ToString & vbNewLine)
                ' Raised for failed rows too, with blnOK False.
                RaiseEvent RowDone(intOldBadIdVal, intNewGoodIdVal, blnOk)
            Next
            'bei einem SqlServer muss IDENTITY-INSERT wieder ausgeschaltet werden
            If dbType = clsDataSQLTools.DBSysEnum.MSSQLServer Then
                ' SQL Server allows IDENTITY_INSERT ON for only one table per session, so it is
                ' switched off once all rows are done.
                If Not EnableIdentityInsert(CType(cnn, Data.SqlClient.SqlConnection), strTblName, False) Then
                    Throw New Exception("INDETITY-INSERT konnte nicht deaktiviert werden!" & vbCrLf & strTblName)
                End If
                blnIdentityInsertOn = False
            End If
            MsgBox("Bitte ggf. auch daran denken, Mapping-Einträge (DTransVal) zu bereinigen!!")
        Catch ex As Exception
            ' Errors end the run with -1. Rows already moved stay moved and appear in the log
            ' written below.
            DisplayError(ex)
            If blnIdentityInsertOn Then
                EnableIdentityInsert(CType(cnn, Data.SqlClient.SqlConnection), strTblName, False)
            End If
            Return -1
        Finally
            CloseCnnIfOpenedBefore(cnn, intWasOpenThenOpend)
            ' The log is written in every case, including the early return and errors. Table name
            ' plus a millisecond timestamp keeps each run's file separate.
            Dim strLogFilDat = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonDocuments)
            strLogFilDat = System.IO.Path.Combine(strLogFilDat, "PrimKeyChanger-" & strTblName & "-" & Now.ToString(clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.FileNameOnMillisecond, False)) & ".log")
            Call (New clsTextFiles).WriteAllTextToFile(strLogFilDat, objSb.ToString)
            ShowWinExplorer(strLogFilDat)
        End Try

    End Function

#Region "Identity Insert [nur Mssql] aktivieren / deaktivieren"

    ''' <summary>
    ''' [EINGABE] Für Tables mit AutoNum Werten (mit "IDENTITY (1, 1) NOT NULL") kann der Insert-Modus umgeschaltet werden. 
    ''' Erst dann kann ein Create-Table (besonders) und ein Insert mit expliziten Feldwert für die Identity-Spalte erfolgen.
    ''' </summary>        
    ''' <param name="cnn">die Connection</param>
    ''' <param name="strTableName">Tabellenname</param>
    ''' <param name="blnEnable">Falls True wird der Insert-Modus eingeschältet (ON)</param>
    ''' <returns>True oder False</returns>
    Private Function EnableIdentityInsert(ByVal cnn As Data.SqlClient.SqlConnection, ByVal strTableName As String, ByVal blnEnable As Boolean) As Boolean
        Try
            ' IDENTITY_INSERT applies per session, so it only affects commands on this connection,
            ' which must already be open.
            If (cnn.State <> ConnectionState.Open) Then
                Throw New Exception("Die Connection muss für das Aktivieren des IdentityInsert bereits geöffnet sein, da dies nur im Kontext einer Connection möglich ist.")
            End If
            Dim cmd = cnn.CreateCommand
            cmd.CommandText = "SET IDENTITY_INSERT " & strTableName & " " & If(blnEnable, "ON", "OFF") & ";"
            ' A SET statement affects no rows, so ExecuteNonQuery returns -1 on success.
            Return cmd.ExecuteNonQuery() = -1
        Catch ex As Exception
            DisplayError(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Events zur Visualisierung des Statusverlaufs immer mehr ausgebaut"
    Public Event RowDone(intOldId As Integer, intNewId As Integer, blnOK As Boolean)
#End Region

End Class
