' Copies the tables of an Access database into the matching SQL Server database by streaming each
' table through SqlBulkCopy. There are two modes: a full initial transfer into a database that is
' emptied first, and a history recovery that copies only Access rows carrying a recover ID.
' DoTransfer drives the run. It checks the form inputs, opens both connections, switches the SQL
' database to bulk-logged recovery, then loops over the table list from GetTableNamesXml,
' recording per-table counts in a DataTable that is rewritten as an XML log after each table. In
' history mode, GetHistoryRecoverTableList supplies the tables to touch, and PrepareHistoryDB
' (unless skipped) must first mark the Access rows whose primary key is missing on SQL Server,
' because the copy step filters on that mark. After the loop come the post-transfer actions,
' foreign key enabling and the log shrink; Finally restores the recovery model and closes the
' connections.
#Region " --- Imports ---"
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports TeldaRix.clsDBStructureInfo
Imports TeldaRix.clsDataSQLTools
Imports IXLAROSqlSrvMgmt.clsSqlSrvMgmt
Imports System.Data.Common
Imports TeldaRix
Imports SBBaseLib

#End Region 'Imports

Partial Public Class frm_MM

    Inherits System.Windows.Forms.Form

#Region " --- Member-Variables ---"

#End Region 'Member-Variables


#Region " --- Form-Properties ---"


#End Region ' --- Form-Properties ---

#Region " --- Method: DoTransfer ---"

    ''' <summary>
    ''' Runs one complete transfer. InitTransfer clears the target, refuses tables that are still
    ''' non-empty and runs the post-transfer script afterwards. HistoryRecover copies only rows with
    ''' a recover ID and then restamps the inserted rows. blnSkipPrepareHistroyDB lets a caller skip
    ''' PrepareHistoryDB when the Access file already carries the recover marks.
    ''' </summary>
    Public Sub DoTransfer(Optional ByVal intTransferMode As TransferModeEnum = TransferModeEnum.InitTransfer, Optional blnSkipPrepareHistroyDB As Boolean = False)

        Dim strAccDBFullPath As String = txtAccDBFullPath.Text
        Dim strAccDBPassword As String = txtAccDBPassword.Text
        ' These parses run before the Try, so non-numeric text in the batch size or timeout boxes
        ' raises an exception to the caller instead of showing a message box.
        Dim intSqlBulkCopyBatchSize As Integer = Integer.Parse(cboBlkCpyBatchSize.Text)
        Dim intSqlBulkCopyTimeOut As Integer = Integer.Parse(cboBlkCpyTimeout.Text)

        Dim cnnAcc As New System.Data.OleDb.OleDbConnection
        Dim strAccConn As String = ""

        Dim sqlComm As New System.Data.SqlClient.SqlCommand
        Dim oleComm As New System.Data.OleDb.OleDbCommand
        Dim strTableName As String = ""
        Dim intRecCntAcc As Integer
        Dim intSumRecCntSql As Integer

        Dim bulkCopy As SqlBulkCopy = Nothing
        Dim sqlSrv As IXLAROSqlSrvMgmt.clsSqlSrvMgmt = New IXLAROSqlSrvMgmt.clsSqlSrvMgmt
        ' Stays at its default of zero until GetDatabaseRecoveryModel runs. Finally writes the
        ' model back only when it is nonzero, so an exit before the read leaves the database's
        ' model untouched.
        Dim SqlSrvRecoveryModel As IXLAROSqlSrvMgmt.clsSqlSrvMgmt.DataBaseRecoveryModelEnum
        Dim lstHistoryRecoverTables As List(Of String) = Nothing
        ' Start of the run. It is used for the log file name, the elapsed-time label and, in
        ' history mode, to find the rows inserted during this run.
        Dim dtActionStart As DateTime = Now


        Try

            Dim strMsg As String

            ' All input problems are gathered into one message so the user sees them together. Any
            ' non-empty message returns before a connection is opened.
            strMsg = ""
            If cboSqlSrvName.Text = "" Then strMsg &= "- Bitte den SQL-Server zunächst angeben!" & vbNewLine
            If txtAccDBFullPath.Text = "" Then
                strMsg &= "- Bitte die Access-Datenbank zunächst angeben!" & vbNewLine
            Else
                If Not IO.File.Exists(txtAccDBFullPath.Text) Then strMsg &= "- Die Access-Datenbank scheint nicht verfügbar!" & vbNewLine
            End If

            If intTransferMode = TransferModeEnum.HistoryRecover Then

                lstHistoryRecoverTables = GetHistoryRecoverTableList()
                If lstHistoryRecoverTables Is Nothing Then strMsg &= "- Die HistoryRecoverTableList ist nicht verfügbar!" & vbNewLine
            End If
            If Not String.IsNullOrEmpty(strMsg) Then
                MsgBox(strMsg)
                Return
            End If


            CreateSqlCnn(False)

            ' The password typed into the form is replaced here by one looked up for the target
            ' database name, so txtAccDBPassword does not reach the connection string.
            strAccDBPassword = GetAccDbPwdOnSqlSrvDatabaseName(_SqlSrvDatabase)

            strAccConn = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                  "Data Source=" & strAccDBFullPath & ";" & _
                                  "Jet OLEDB:Database Password=" & strAccDBPassword & ";"
            ' Share Exclusive opens the Access file so that no other process can open it while the
            ' transfer runs.
            If cbxOpenAccessDBExclusive.Checked Then strAccConn &= "Mode=Share Exclusive;"
            cnnAcc.ConnectionString = strAccConn

            'SqlConnection bleibt geöffnet
            Try

                ' If any open fails, the method returns after the message; Finally still runs and
                ' closes both connections.
                cnnSql.Open()
                _cnnSql.ChangeDatabase(_SqlSrvDatabase)
                cnnAcc.Open()

            Catch myEx As Exception

                MsgBox("Error beim Öffnen der Connections" & vbNewLine & myEx.Message)
                Return
            End Try


            sqlComm.Connection = _cnnSql
            sqlComm.CommandTimeout = 300

            oleComm.Connection = cnnAcc
            oleComm.CommandTimeout = 300

            ' Only when the target database is WAESB must the Access DBInfo table report a version
            ' matching the expected pattern. Otherwise the thrown exception reaches the outer
            ' Catch before the recovery model is changed, and nothing is copied.
            Select Case _SqlSrvDatabase
                Case WAEDBNameEnum.WAESB.ToString
                    oleComm.CommandText = "SELECT TOP 1 DBVer FROM DBInfo;"
                    Dim strDBVer = CStr(oleComm.ExecuteScalar())
                    If Not (strDBVer Like "4.41.*") Then
                        Throw New Exception("Die ausgewähle Access-DB hat nicht die passende Struktur-Version 4.41.000!" & vbNewLine & strDBVer)
                    End If
            End Select

            ' The current model is saved before switching to bulk-logged so that bulk inserts are
            ' minimally logged. Finally puts the saved value back.
            SqlSrvRecoveryModel = sqlSrv.GetDatabaseRecoveryModel(cnnSql, _SqlSrvDatabase)
            sqlSrv.SetDataBaseRecoveryModel(cnnSql, _SqlSrvDatabase, DataBaseRecoveryModelEnum.BulkLogged)

            Dim dstSql As New DataSet
            Dim dtSql As New DataTable


            ' One row per SQL table. The three added columns collect, per table, the Access row
            ' count, the SQL count before the copy and the SQL count after it.
            Dim tblNameInfoSql As String = GetTableNamesXml(_SqlSrvDatabase)
            dstSql = clsDataSQLTools.LoadDataSetFromXmlString(tblNameInfoSql)
            dtSql = dstSql.Tables(0)
            dtSql.Columns.Add(New DataColumn("RecCntAcc", GetType(Integer)))
            dtSql.Columns.Add(New DataColumn("RecCntSql", GetType(Integer)))
            dtSql.Columns.Add(New DataColumn("RecCntSqlInit", GetType(Integer)))

            Dim intRetRows As Integer = 0
            Dim strRetMsg As String = ""
            If intTransferMode = TransferModeEnum.InitTransfer Then
                ' The target is emptied first. A positive intRetRows is treated as failure and
                ' aborts the run through the outer Catch.
                sqlSrv.ClearDatabase(_cnnSql, _SqlSrvDatabase, "IknowWhatIdo", "DBInfoFK", intRetRows, strRetMsg, 0, True, True, "")
                If intRetRows > 0 Then Throw New Exception("ClearDatabase konnte für die vorhandene Datenbank nicht erfolgreich ausgeführt werden.")
            End If

            ' PrepareHistoryDB receives the full table list but only processes the names in the
            ' recover list. If it returns False, the transfer stops before any copy.
            If intTransferMode = TransferModeEnum.HistoryRecover And Not blnSkipPrepareHistroyDB Then
                ' PrepareHistoryDB has shown its error; without the recover marks nothing is copied.
                If Not PrepareHistoryDB(cnnSql, cnnAcc, dtSql) Then Return
            End If

            ' KeepIdentity writes the source identity values instead of generating new ones, so
            ' keys referenced from other tables still match. KeepNulls writes NULLs instead of
            ' applying column defaults. No external transaction is passed.
            bulkCopy = New SqlBulkCopy(_cnnSql, SqlBulkCopyOptions.KeepIdentity Or SqlBulkCopyOptions.KeepNulls _
                                          , Nothing) 'Options.Default Unterstützt keine Transaction)
            ' OnSqlRowsCopied is raised after every 1000 rows copied, for progress display.
            bulkCopy.NotifyAfter = 1000
            AddHandler bulkCopy.SqlRowsCopied, AddressOf OnSqlRowsCopied

            bulkCopy.BulkCopyTimeout = intSqlBulkCopyTimeOut
            ' A batch size of 0 makes SqlBulkCopy send each table as a single batch.
            bulkCopy.BatchSize = intSqlBulkCopyBatchSize

            Dim intTblCnt As Integer = 0
            pgbTables.Minimum = 0
            pgbTables.Maximum = dtSql.Rows.Count
            pgbTables.Value = 0
            pgbTables.Update()
            ' intTblCnt counts every listed table, including those skipped in history mode, so the
            ' label and pgbTables show the position in the full list.
            For Each drSql In dtSql.Rows
                intTblCnt += 1
                strTableName = CStr(drSql("Name"))

                ' lstHistoryRecoverTables cannot be Nothing here, because validation returned
                ' earlier in that case.
                If intTransferMode = TransferModeEnum.HistoryRecover AndAlso Not lstHistoryRecoverTables.Contains(strTableName) Then Continue For

                sqlComm.CommandText = "SELECT COUNT(*) AS RecCnt FROM dbo." & strTableName
                Dim intRecCntSqlInit As Integer = CInt(sqlComm.ExecuteScalar())

                ' In InitTransfer, a row left after ClearDatabase aborts the whole run: the
                ' message box appears, then the exception goes to the outer Catch. In
                ' HistoryRecover, existing rows are expected and allowed.
                If intRecCntSqlInit > 0 Then
                    If intTransferMode = TransferModeEnum.InitTransfer Then
                        MsgBox("Die Tabelle " & strTableName & " ist nicht mehr leer!" & vbNewLine & "Es werden daher keine Datensätze in diese Tabelle transferiert bzw. der gesamte Transfer wird abgebrochen!", , "Datentransfer nun in eine LEERE Datenbank erlaubt!" & vbNewLine & "Ggf. bitte die Datenbanken zunächst neu anlegen.")
                        Throw New Exception("Datentransfer nun in eine LEERE Datenbank erlaubt!" & vbNewLine & "Die Tabelle " & strTableName & " ist nicht mehr leer!" & vbNewLine & "Es werden daher keine Datensätze in diese Tabelle transferiert bzw. der gesamte Transfer wird abgebrochen!")
                    End If
                End If

                lblCurTblName.Text = "Tabelle " & intTblCnt.ToString & "/" & dtSql.Rows.Count.ToString & "  (" & strTableName & ")"
                lblWorkIndic.Text = ""
                lblWorkIndic.Refresh()

                pgbRecords.Minimum = 0
                pgbRecords.Value = 0
                pgbRecords.Update()
                Me.Refresh()
                System.Windows.Forms.Application.DoEvents()

                bulkCopy.DestinationTableName = "dbo." & strTableName

                bulkCopy.ColumnMappings.Clear()
                lblWorkIndic.Text = "Daten aus Quell-Tabelle lesen..."
                lblWorkIndic.Refresh()


                ' The count uses the same filter as the read below, so the progress maximum equals
                ' the rows to be copied. For example, a table of 500 rows where 20 have
                ' Hist_RecoverID set gives a maximum of 20 in history mode.
                oleComm.CommandText = "SELECT COUNT(*) AS RecCnt FROM " & strTableName
                If intTransferMode = TransferModeEnum.HistoryRecover Then oleComm.CommandText &= " WHERE  Hist_RecoverID IS NOT NULL"
                Try
                    intRecCntAcc = CInt(oleComm.ExecuteScalar())
                Catch ex As Exception
                    Debug.Print(ex.ToString)
                    Throw
                End Try

                drSql("RecCntAcc") = intRecCntAcc
                sqlComm.CommandText = "SELECT COUNT(*) AS RecCnt FROM dbo." & strTableName
                ' Stored as RecCntSqlInit so the log and DoRecCntDiffCheck can set the
                ' before-count against the after-count.
                Dim intRecCntSql As Integer = CInt(sqlComm.ExecuteScalar())
                drSql("RecCntSqlInit") = intRecCntSql

                pgbRecords.Maximum = intRecCntAcc

                Dim drRead As OleDb.OleDbDataReader = Nothing
                ' The reader streams rows straight into WriteToServer without loading the table
                ' into memory.
                oleComm.CommandText = "SELECT * FROM " & strTableName
                If intTransferMode = TransferModeEnum.HistoryRecover Then oleComm.CommandText &= " WHERE  Hist_RecoverID IS NOT NULL"
                Try

                    Try

                        drRead = oleComm.ExecuteReader

                    Catch ex As Exception
                        Debug.Print(ex.ToString)
                        Throw
                    End Try

                    Dim dtReadSchema As DataTable = drRead.GetSchemaTable

                    'Anpassung der Column-Mappings für unterschiedliche Spalten-Reihenfolge und nicht identischen Spaltennamen
                    Dim dtDestCols As DataTable = clsDataSQLTools.GetDataTableByReader(cnnSql, "SELECT * FROM " & strTableName & " WHERE 1=2", "", "", "", Nothing, CType(-1, LoadOption), False, "")
                    Dim destCol As DataColumn = Nothing
                    Dim strSourceColName As String = ""
                    For Each drAccCol As DataRow In dtReadSchema.Rows

                        strSourceColName = CStr(drAccCol("ColumnName"))
                        ' The DataColumnCollection lookup falls back to a case-insensitive match.
                        ' A source column that differs only in case therefore still maps, and the
                        ' mapping uses the destination's exact spelling.
                        destCol = dtDestCols.Columns(strSourceColName)
                        ' In history mode, the recover-ID column exists only in Access and is
                        ' skipped silently. Any other unmatched column is reported, left out of
                        ' the mappings, and the copy continues.
                        If destCol Is Nothing Then
                            If intTransferMode = TransferModeEnum.HistoryRecover And strSourceColName = conRecoverIDColName Then
                                Continue For
                            End If
                            Debug.Print(strSourceColName)
                            MsgBox("Die Spalte " & strTableName & "." & strSourceColName & " konnte in der Zieltabelle nicht gefunden werden." & vbNewLine & "Die Spalte wird ausgelassen, was zu einem unvollständigem Datentransfehr führt.", MsgBoxStyle.Critical)
                        Else
                            If Not (String.Equals(strSourceColName, destCol.ColumnName)) Then
                                Debug.Print(strSourceColName)
                            End If
                            ' Mappings by name make the copy independent of column order. They
                            ' were cleared above so that mappings from the previous table do not
                            ' remain.
                            Dim colmap As New SqlBulkCopyColumnMapping(strSourceColName, destCol.ColumnName)
                            bulkCopy.ColumnMappings.Add(colmap)
                        End If
                    Next

                    'Hat die Tabelle überhaupt Daten? (Wichtig, wenn Access-File nie 'geöffnet' wurde, um den Upgrade durchzuführen)
                    If drRead.HasRows Then
                        lblWorkIndic.Text = "Transfer... (" & FormatNumber(intRecCntAcc, 0, , , TriState.True) & " Datensätze)"
                        lblWorkIndic.Refresh()
                        ' WriteToServer reads the reader to its end. The reader is closed before
                        ' the history UPDATE; Finally closes it if an exception left it open.
                        bulkCopy.WriteToServer(drRead)
                        drRead.Close()
                        If intTransferMode = TransferModeEnum.HistoryRecover Then
                            'Alle IXLARO-Tabellen, die einen DAT-Sys-Field und VN-Field beinhalten, WENN History-Date >= ActTransferStart
                            'UPDATE Datum und VersionsNr
                            'Historische Datensätze können für alle Tabellen ermittelt werden (egal ob es Log-Tabellen oder Haupt-Tabellen sind!)
                            sqlComm.Parameters.Clear()
                            ' Rows whose TblSys_InsDat is at or after dtActionStart, meaning rows
                            ' inserted during this run, get a fixed old insert date, VN -1 and the
                            ' user name RecoverHistory. Parameters are cleared first because
                            ' sqlComm is reused for every table.
                            sqlComm.CommandText = "UPDATE " & strTableName & " SET TblSys_InsDat=@TblSys_InsDat, TblSys_VN=-1, TblSys_InsUsrNm='RecoverHistory' WHERE TblSys_InsDat>=@TransferStart"
                            sqlComm.Parameters.AddWithValue("@TblSys_InsDat", DateSerial(2000, 1, 1)) '01.01.2000
                            sqlComm.Parameters.AddWithValue("@TransferStart", dtActionStart)
                            sqlComm.ExecuteNonQuery()

                        End If

                    End If

                Catch ex As Exception
                    ' A failing table does not stop the run. After the message, identity insert is
                    ' switched off for that destination, and processing goes on with the index
                    ' rebuild and counts for the same table.
                    MsgBox("Tabelle: " & strTableName & vbNewLine & ex.ToString)
                    'Set Identity-Insert OFF wäre wichtig!
                    sqlSrv.EnableIdentityInsert(_cnnSql, bulkCopy.DestinationTableName, False)

                Finally
                    If drRead IsNot Nothing AndAlso Not drRead.IsClosed Then drRead.Close()

                End Try

                'Indizes rebuilden, da nach Daten-Transfer die STATS evtl. durcheinander geraten sind!
                'Rebuild hier, um Fehler-Msg hier bereits bei der jeweiligen Tabelle ausgeben zu können.
                Try
                    lblWorkIndic.Text = "Rebuild ALL INDEXES... on: " & strTableName
                    lblWorkIndic.Refresh()
                    ' A rebuild failure only shows a message naming the table; the loop continues.
                    sqlComm.CommandText = "ALTER INDEX ALL ON dbo." & strTableName & " REBUILD;"
                    sqlComm.ExecuteNonQuery()
                    lblWorkIndic.Text = "Index Rebuild finished"
                    lblWorkIndic.Refresh()
                Catch ex As Exception
                    MsgBox("Fehler beim Rebuild der Indizes für Tabelle: " & strTableName & vbNewLine & _
                           sqlComm.CommandText & vbNewLine & _
                           "Rebuld der Indizes manuell im SSMS nachholen!" & vbNewLine & vbNewLine & ex.ToString)
                End Try


                sqlComm.CommandText = "SELECT COUNT(*) AS RecCnt FROM dbo." & strTableName
                ' This after-count is stored in RecCntSql and added to intSumRecCntSql for the
                ' final label.
                Dim intRecCntSqlAfter As Integer = CInt(sqlComm.ExecuteScalar())
                drSql("RecCntSql") = intRecCntSqlAfter

                intSumRecCntSql += intRecCntSqlAfter
                pgbTables.Value = intTblCnt
                pgbTables.Update()
                pgbRecords.Value = pgbRecords.Maximum
                pgbRecords.Update()
                System.Windows.Forms.Application.DoEvents()

                ' The log file sits next to the Access file, named with its path plus "~", the
                ' start timestamp and ".SQLTransferLog.xml"; for db.mdb that is
                ' db.mdb~<timestamp>.SQLTransferLog.xml. It is rewritten after each table, so it
                ' holds the progress so far if the run aborts.
                dtSql.WriteXml(strAccDBFullPath & "~" & clsDateTime.FormatDateTimeIXLARO(dtActionStart, clsDateTime.GetDateFormatString(clsDateTime.DateTimeFormatEnum.FileNameDateTime, False), "") & ".SQLTransferLog.xml")
                System.Windows.Forms.Application.DoEvents()

            Next

            ' Cleared so an error after the loop does not name the last copied table.
            strTableName = ""
            Dim strPostTransScript As String = ""
            If intTransferMode = TransferModeEnum.InitTransfer Then
                ' The script is looked up by database name and runs only in InitTransfer. An empty
                ' result means there is no script.
                strPostTransScript = GetPostTransferScriptOnSqlSrvDatabaseName(_SqlSrvDatabase)
                If Not String.IsNullOrEmpty(strPostTransScript) Then sqlSrv.ExecuteSQLScript(_cnnSql, strPostTransScript, False)
            End If

            If intTransferMode = TransferModeEnum.HistoryRecover Then
                ' For WAESB, this sums the recovered dosage rows per patient and substance in
                ' Access, converted to the substance's standard unit via the UnitCalc column f.
                ' Each sum is then recorded negated through AddPatDosHist. For example, rows with
                ' DosAbs 5, PosAnz 2, f 1 and DosAbs 10, PosAnz 1, f 0.001 give 10.01, passed as
                ' -10.01.
                If cnnSql.Database.Equals(WAEDBNameEnum.WAESB.ToString, StringComparison.OrdinalIgnoreCase) Then
                    'Post-Actions nach History-Recover in die WAESB:
                    'Vordosierung nach WERT überprüfen!
                    lblWorkIndic.Text = "Historische Vordosierung anpassen..."
                    strPostTransScript = "SELECT Zub.Patient, ZubDet.STID, SUM([ZubDet].[DosAbs]*[f]*[ZubDet].[PosAnz]) AS DosAbsInStdUnit, ST.STStdUnit " & _
                                      "FROM ((Zub INNER JOIN ZubDet ON Zub.ZubID = ZubDet.ZubID) INNER JOIN ST ON ZubDet.STID = ST.STID) INNER JOIN UnitCalc ON (ST.STStdUnit = UnitCalc.Udest) AND (ZubDet.DosUnit = UnitCalc.Usrc)" & vbNewLine & _
                                      "WHERE ZubDet.ZubStatID > 0 AND ZubDet.STID>0 AND ZubDet.Hist_RecoverID IS NOT NULL" & vbNewLine & _
                                      "GROUP BY ZubDet.STID, Zub.Patient, ST.STStdUnit"
                    oleComm.Parameters.Clear()
                    oleComm.CommandText = strPostTransScript
                    Dim dtDosHistToRecover As New DataTable("DosHistRecover")
                    ' The result is loaded fully before the loop, so the Access reader is closed
                    ' before clsPatient writes through cnnSql.
                    dtDosHistToRecover.Load(oleComm.ExecuteReader())
                    pgbRecords.Value = 0
                    pgbRecords.Maximum = dtDosHistToRecover.Rows.Count
                    Me.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                    Dim SBPat As New clsPatient
                    For Each drToRecover As DataRow In dtDosHistToRecover.Rows
                        SBPat.AddPatDosHist(cnnSql, CInt(drToRecover("Patient")), CInt(drToRecover("STID")), CDbl(drToRecover("DosAbsInStdUnit") * -1), CType(CInt(drToRecover("STStdUnit")), clsUnits.UnitIDEnum), Nothing)
                        pgbRecords.Value += 1
                        ' The bar is redrawn only every tenth row to limit UI work.
                        If pgbRecords.Value Mod 10 = 0 Then pgbRecords.Refresh()
                    Next
                End If
            End If


            Dim strErrRelations As String = ""
            Dim intErrCnt As Integer = 0

            ' Enables the foreign keys listed in DBInfoFK. Failing relations come back through
            ' intErrCnt and strErrRelations and are shown non-modally, so the method still
            ' finishes.
            sqlSrv.EnableAllForeignKeysOnDBInfoFKTable(_cnnSql, _SqlSrvDatabase, True, intErrCnt, strErrRelations, "DBInfoFK", "")
            If intErrCnt > 0 Then
                strErrRelations = vbNewLine & strErrRelations
                Dim dlg As New frmDisplayText
                dlg.SetHeadline("Folgende Datenbeziehungen sind nicht konsistent und sollten bereinigt werden!")
                dlg.SetDisplayText(strErrRelations, False, " ")
                dlg.Show()
            End If

            'Ggf. Transaction-Logfile abbauen, da es evtl. IMMENS nach dem Transfer angewachsen ist..
            '... zu guter Letzt ggf. das LOG-FILE auf das ursprüngliche Mindestmaß reduzieren
            Try
                Dim strSqlSrvDBLogName As String = ""
                ' In sys.database_files, type 1 is the log file. SHRINKFILE then reduces it to a
                ' target of 8 MB. A failure only shows a message.
                sqlComm.CommandText = "SELECT TOP 1 name FROM sys.database_files WHERE type=1"
                strSqlSrvDBLogName = CStr(sqlComm.ExecuteScalar())
                sqlComm.CommandText = "DBCC SHRINKFILE (" & strSqlSrvDBLogName & ", 8)"
                sqlComm.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            ' Receives dtSql with the Access, initial SQL and final SQL counts per table.
            DoRecCntDiffCheck(dtSql)

            lblCurTblName.Text = intTblCnt.ToString & " Tabellen bearbeitet. (Dauer: " & (Now - dtActionStart).Duration.ToString("hh\:mm\:ss") & ")"
            lblWorkIndic.Text = "Transfer beendet: " & FormatNumber(intSumRecCntSql, 0, , , TriState.True) & " Datensätze insgesamt."
            lblWorkIndic.Font = New Font(lblWorkIndic.Font, FontStyle.Bold)

        Catch ex As Exception
            ' strTableName names the table in progress, or is empty when the error happened before
            ' or after the loop.
            MsgBox("Error: TableName: " & strTableName & vbNewLine & ex.ToString)

        Finally
            'Jedenfalls vor dem Transfer erfolgte Änderung wieder rückgängig machen...
            If Not (_cnnSql Is Nothing) Then
                ' Runs whether the transfer succeeded or not. The recovery model is restored
                ' before the connection closes, because SetDataBaseRecoveryModel needs cnnSql.
                If SqlSrvRecoveryModel <> 0 Then sqlSrv.SetDataBaseRecoveryModel(cnnSql, _SqlSrvDatabase, SqlSrvRecoveryModel)
                _cnnSql.Close()
                cnnAcc.Close()
                If Not (bulkCopy Is Nothing) Then bulkCopy.Close()
            End If
        End Try

    End Sub 'DoTransfer

#End Region 'DoTransfer
    ''' <summary>
    ''' Reads HistoryRecover\RecoverTableList-WAESB.xml next to the executable and returns the
    ''' trimmed Name text of each Tbl element under the root. If the file is missing, it shows a
    ''' message and returns Nothing, which callers treat as the list being unavailable. DoTransfer
    ''' matches names with List.Contains, which is case-sensitive.
    ''' </summary>
    Private Function GetHistoryRecoverTableList() As List(Of String)

        Dim lstTables As New List(Of String)
        Dim xmlFileName As String = IO.Path.Combine(IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), "HistoryRecover", "RecoverTableList-WAESB.xml")
        If Not (IO.File.Exists(xmlFileName)) Then
            MsgBox("Die RecoverTableList.xml -Datei ist nicht unter" & vbNewLine & xmlFileName & vbNewLine & "verfügbar!", MsgBoxStyle.Information)
            Return Nothing
        End If

        Dim doc As New Xml.XmlDocument
        doc.Load(xmlFileName)
        For Each nodeEntry As Xml.XmlElement In doc.DocumentElement.SelectNodes("Tbl")
            lstTables.Add(nodeEntry.SelectSingleNode("Name").InnerText.Trim)
        Next

        Return lstTables
    End Function

    ''' <summary>
    ''' Marks the Access rows to recover. For each listed table, it makes sure the Access table has
    ''' the recover-ID column, clears it, then numbers consecutively from 1 every Access row whose
    ''' primary key is absent from the SQL table. For example, Access keys 1 to 5 with SQL holding
    ''' 1, 2 and 4 give rows 3 and 5 the IDs 1 and 2. It returns True on success; on error it shows
    ''' the error and returns False.
    ''' </summary>
    Public Function PrepareHistoryDB(ByVal cnnSql As SqlClient.SqlConnection, ByVal cnnAcc As OleDbConnection, ByVal dtAccTblNames As DataTable) As Boolean

        Dim cnoSqlSrvStateEnum As CnnOpenRetEnum
        Dim cnoOleStateEnum As CnnOpenRetEnum

        ' The returned states record whether each connection was already open, so Finally closes
        ' only those this method opened.
        cnoSqlSrvStateEnum = OpenCnn(cnnSql)
        cnoOleStateEnum = OpenCnn(cnnAcc)

        Dim objCultureInvariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        Try

            Dim intRecID As Integer
            Dim lstHistoryRecoverTables As List(Of String) = GetHistoryRecoverTableList()

            Dim cmdAcc As OleDbCommand = cnnAcc.CreateCommand
            Dim cmdSql As SqlCommand = cnnSql.CreateCommand
            Dim dtAccTbl As DataTable
            Dim drAccTbl As DataRow

            'Setze RecoverID auf 'NULL' für alle Tbls und Records (Bulkload hat den NULL-Wert nicht übernommen, aber die Spalte wurde bereits bei der Initialisierung erstellt!) 
            Dim strTableName As String = ""
            Dim strPKColName As String = ""

            pgbTables.Maximum = dtAccTblNames.Rows.Count
            pgbTables.Value = 0
            For Each drTbl As DataRow In dtAccTblNames.Rows
                intRecID = 1
                strTableName = CStr(drTbl.Item("Name"))
                lblCurTblName.Text = strTableName
                pgbTables.Value += 1
                pgbRecords.Value = 0

                ' Only tables in the recover list are processed. The progress bar still advances
                ' for every table in dtAccTblNames.
                If Not lstHistoryRecoverTables.Contains(strTableName) Then Continue For

                Try
                    ' Adding the column fails if it already exists. That error is only printed, so
                    ' the existing column is reused.
                    cmdAcc.CommandText = "ALTER TABLE " & strTableName & " ADD  " & conRecoverIDColName & " integer;"
                    cmdAcc.ExecuteNonQuery()

                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try

                ' Clears marks from any earlier run, so only rows found missing in this pass carry
                ' an ID.
                cmdAcc.CommandText = "UPDATE " & strTableName & " SET  " & conRecoverIDColName & "=NULL;"
                cmdAcc.ExecuteNonQuery()

                'Begin Recover Activity on Historical Records
                cmdAcc.CommandText = "SELECT * FROM " & strTableName
                dtAccTbl = New DataTable(strTableName)
                ' The whole table is loaded into memory, so cmdAcc is free for the per-row UPDATEs
                ' while the rows are iterated.
                dtAccTbl.Load(cmdAcc.ExecuteReader())

                ' The key name comes from the SQL table, and only its first key column is used.
                ' The Access table must have a column of the same name.
                strPKColName = clsDBStructureInfo.GetDBTablePrimKeyColumnNames(cnnSql, strTableName, "dbo", "")(0)
                Dim AccPKDatatype As Type = dtAccTbl.Columns(strPKColName).DataType

                pgbRecords.Maximum = dtAccTbl.Rows.Count
                Dim recordCount As Integer = 0

                For Each drAccTbl In dtAccTbl.Rows
                    recordCount += 1
                    If recordCount Mod 100 = 0 Then
                        lblWorkIndic.Text = "Prepare Hist-DB:   " & strTableName & "; " & recordCount.ToString & "/" & dtAccTbl.Rows.Count.ToString & "  recover: " & intRecID.ToString
                        lblWorkIndic.Refresh()
                        pgbRecords.Value = recordCount
                        pgbRecords.Update()
                    End If
                    If recordCount Mod 1000 = 0 Then System.Windows.Forms.Application.DoEvents()
                    cmdSql.Parameters.Clear()

                    ' The key value is converted to the Access column's type with invariant
                    ' culture, so the same typed value binds to both the SQL lookup and the Access
                    ' UPDATE.
                    Dim accPKValue = Convert.ChangeType(drAccTbl(strPKColName), AccPKDatatype, objCultureInvariant)
                    cmdSql.CommandText = "IF EXISTS (SELECT * FROM " & strTableName & " WHERE " & strPKColName & "=@PKValue)" & vbNewLine & _
                                                  "    SELECT 1" & vbNewLine & _
                                                  "ELSE" & vbNewLine & _
                                                  "    SELECT 0;"
                    cmdSql.Parameters.AddWithValue("@PKValue", accPKValue)
                    ' One round trip per Access row. The SELECT returns 1 or 0, so blnExists is
                    ' True only when the key is present on SQL Server.
                    Dim blnExists As Boolean = (cmdSql.ExecuteScalar() = 1)

                    If Not blnExists Then
                        cmdAcc.Parameters.Clear()
                        cmdAcc.CommandText = "UPDATE " & strTableName & " SET  " & conRecoverIDColName & "=" & intRecID.ToString _
                                             & " WHERE " & strPKColName & "=@PKValue"
                        cmdAcc.Parameters.AddWithValue("@PKValue", accPKValue)
                        cmdAcc.ExecuteNonQuery()
                        ' intRecID advances only for marked rows, so each table's IDs run without
                        ' gaps from 1.
                        intRecID += 1

                    End If

                Next

                pgbRecords.Value = recordCount
                Me.Refresh()
                System.Windows.Forms.Application.DoEvents()
            Next

            Return True

        Catch ex As Exception
            ' Any error in any table ends the preparation. Rows marked before the error keep their
            ' IDs in the Access file.
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ErrHILAndContinue, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            Return False

        Finally
            ' The Finally block closes each connection only if it was opened above; connections
            ' the caller had open stay open.
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnnSql, cnoSqlSrvStateEnum, False)
            clsDataSQLTools.CloseCnnIfOpenedBefore(cnnAcc, cnoOleStateEnum, False)
        End Try

    End Function

End Class 'frm_MM
