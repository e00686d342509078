''' <summary>
''' Main window of a tool that picks prescriptions from an Access database by user criteria, writes
''' them as send-block XML files into a to-send folder, lists and sends those files, loads status,
''' cancels single prescriptions and edits the application settings. The criteria controls feed
''' GetCritForSendBlockFilesBuild, which returns one SQL WHERE fragment, or an empty string meaning
''' "abort". Building, the on-screen list and the PRIVABEX form all consume that fragment. The
''' to-send folder comes from My.Settings and is read by FillToSendFilesListBox, which building,
''' deleting and refreshing call again. ConfigChanged and InitDone together decide whether leaving
''' the settings tab asks to save.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Set by every settings text box's TextChanged handler and by auto-configuration; Form1_Load
    ''' resets it after filling the settings controls, and tab1_SelectedIndexChanged and
    ''' btnSaveConfigAsDialog_Click read it.
    ''' </summary>
    Friend Property ConfigChanged As Boolean = False
    Friend Property InitDone As Boolean 'Flag, if Application-Start is completed yet


    ''' <summary>
    ''' Returns True when navigation to the blank page starts and False if Navigate throws; every
    ''' caller shown here ignores the result and calls it only to clear the previous response or
    ''' file view.
    ''' </summary>
    Public Function ClearWebBrowserControl() As Boolean
        'neue Methode zum Cleanup der Internet-Browser-URL Anzeige
        Try
            WebBrowser1.Navigate("about:blank")
            ClearWebBrowserControl = True
        Catch ex As Exception
            ClearWebBrowserControl = False
        End Try
    End Function

    ''' <summary>
    ''' Puts the placeholder "-" back into the three progress labels so values from an earlier send
    ''' run are not shown during a new one; btnSendFilesToServer_Click calls it just before sending.
    ''' </summary>
    Public Sub ClearProgressInfos()
        Try
            lblCurSendBlockFileCnt.Text = "-"
            lblCurSendBlockFileName.Text = "-"
            lblLieferIdReturn.Text = "-"
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Restores every criterion to "no filter": date pickers unchecked (so
    ''' GetCritForSendBlockFilesBuild skips them), IK set to the "(alle)" entry, transaction numbers
    ''' and free SQL emptied, and free SQL switched back to AND mode.
    ''' </summary>
    Public Sub ResetSendBlockFilesCrit()
        'neue Methode zum Reset der CritInputs zum Sendeblock-Files-Erstellen-krit  
        Try
            With dtmRezPrintDatVon_Crit
                .CustomFormat = "dd.MM.yyyy"
                .Format = DateTimePickerFormat.Custom
                .ShowCheckBox = True
                .Value = Date.Today
                .Checked = False
            End With
            With dtmRezPrintDatBis_Crit
                .CustomFormat = "dd.MM.yyyy"
                .Format = DateTimePickerFormat.Custom
                .ShowCheckBox = True
                .Value = Date.Today
                .Checked = False
            End With
            With dtmeRezTimeStamp_Crit
                .CustomFormat = "dd.MM.yyyy HH:mm"
                .Format = DateTimePickerFormat.Custom
                .ShowCheckBox = True
                ' A fixed default for the timestamp picker, parsed with the invariant culture so
                ' the ISO text is read the same way on every system locale; it only matters once
                ' the user checks the box.
                .Value = Convert.ToDateTime("2013-01-01T00:00:00", System.Globalization.CultureInfo.InvariantCulture)
                .Checked = False
            End With
            ' DBNull is the IK value of the "(alle)" row that FillIKCombo puts first, so this
            ' selects "all IKs"; DBNull.ToString is empty, which GetCritForSendBlockFilesBuild
            ' treats as no IK filter.
            cboRezAbrIK_Crit.SelectedValue = System.DBNull.Value
            txteRezTransNo_Crit.Text = String.Empty
            txtSQL_Crit.Text = String.Empty
            ' With AND mode on, free SQL is appended to the generated criteria instead of
            ' replacing them.
            cbxSQL_AND_Crit.Checked = True
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Load calls this with False when the expiry check fails; btnRunSpecAct_Click can call it by
    ''' name with True to turn the four action buttons back on.
    ''' </summary>
    Public Sub EnableAllButtons(ByVal blnEnable As Boolean)
        Try
            btnBuildPRezDoc.Enabled = blnEnable
            btnSendFilesToServer.Enabled = blnEnable
            btnLadeStatusRezept.Enabled = blnEnable
            btnStorniereRezept.Enabled = blnEnable
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of matching files added, -1 if the folder does not exist, and 0 if an
    ''' exception is caught. Each item is the file's full path, which lbxToSendFilesList_MouseClick
    ''' passes straight to the browser. With blnClearFirst False the new entries are appended to the
    ''' existing ones, so repeated calls could list a file twice.
    ''' </summary>
    Friend Function FillToSendFilesListBox(blnSetToChecked As Boolean, Optional blnClearFirst As Boolean = True) As Long
        Dim retVal As Long

        Dim intCnt As Integer = 0
        Dim strtoSendPath As String = String.Empty
        Try
            ' Read straight from My.Settings, so a path typed on the settings tab only takes
            ' effect here after it has been saved.
            strtoSendPath = My.Settings.FiveRxToSendFolderFullPath
            If Not System.IO.Directory.Exists(strtoSendPath) Then
                MsgBox("Das Verzeichnis für die Sende-Block-Dateien ist noch nicht verfügbar." & vbNewLine & "Bitte in den Einstellungen anschließend entsprechend erstmalig konfigurieren." & vbNewLine & "Am besten über AutoKonfiguration")
                retVal = -1
                Exit Try
            End If
            If blnClearFirst Then
                lbxToSendFilesList.Items.Clear()
            End If
            ' The "*.*.xml" wildcard is only a rough pre-filter on the folder listing; the Like
            ' test below decides which files are listed.
            For Each fileItem As System.IO.FileInfo In New System.IO.DirectoryInfo(strtoSendPath).GetFiles("*.*.xml")
                ' Only names of the form date, a fixed-length middle part and ".xml" count as
                ' send-block files. btnDeleteToSendFiles_Click uses the same pattern.
                If fileItem.Name Like g_conSendBlockFileNamePattern Then
                    ' The second argument sets the checked state, so Load, delete and refresh
                    ' (which all pass True) leave every listed file checked.
                    lbxToSendFilesList.Items.Add(fileItem.FullName, blnSetToChecked)
                    intCnt += 1
                End If
            Next fileItem
            retVal = intCnt
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Fills the given combo with IK/label pairs: an "(alle)" row with a null IK, then the IKs from
    ''' the Identifikation table, then the IKs of business partners that belong to group
    ''' enmBase.GPGrID.IK. If the database file does not exist, the combo stays unbound.
    ''' </summary>
    Public Sub FillIKCombo(cb As ComboBox)
        'TEST, um die In der GP-Tabelle hinterlegten IK´s (TypID=19) in die cboRezAbrIK zu übertragen
        Dim sbDBCon As New System.Data.OleDb.OleDbConnection

        Dim dbCmd As System.Data.OleDb.OleDbCommand
        Dim dbTbl As New DataTable("LAList")
        Dim dbAdapter As New System.Data.OleDb.OleDbDataAdapter
        Try
            Dim strSBDatFullpath As String = My.Settings.SBDatFullPath
            If Not System.IO.File.Exists(strSBDatFullpath) Then
                Exit Sub
            End If
            ' The password constant g_conSBPwd is handed to the shared Access helper; the
            ' connection is closed in Finally whether the fills succeed or not.
            sbDBCon = clsOleDB.OpenAccessDBAsConnection(strSBDatFullpath, g_conSBPwd)
            dbCmd = sbDBCon.CreateCommand()
            ' This first Fill is needed only to create the IK and Bez columns in dbTbl. Clear then
            ' removes the rows but keeps the columns, so the "(alle)" row can be added as the
            ' first row and the same query is run again below.
            dbCmd.CommandText = "SELECT ApoIK AS IK, ApoIK & ' | ' & [IdLine1] AS Bez FROM Identifikation WHERE ApoIK IS NOT NULL"
            dbAdapter.SelectCommand = dbCmd
            dbAdapter.Fill(dbTbl)
            dbTbl.Clear()
            dbTbl.Rows.Add(DBNull.Value, "(alle)")
            dbCmd.CommandText = "SELECT ApoIK AS IK, ApoIK & ' | ' & [IdLine1] AS Bez FROM Identifikation WHERE ApoIK IS NOT NULL"
            dbAdapter.SelectCommand = dbCmd
            dbAdapter.Fill(dbTbl)
            ' Only partners with a row in GPGPGr for the IK group and a non-null RezAbrIK9 are
            ' included, sorted by company name; their labels read "IK | name, town".
            dbCmd.CommandText = "SELECT RezAbrIK9 AS IK, [RezAbrIK9] & ' | ' & [GPFaName] & ', ' & [Ort] AS Bez FROM GP WHERE EXISTS(SELECT * FROM GPGPGr WHERE GPGPGr.GPID=GP.GPID AND GPGPGr.GPGrID=" & enmBase.GPGrID.IK & ") AND RezAbrIK9 IS NOT NULL ORDER BY GPFaName"
            dbAdapter.SelectCommand = dbCmd
            dbAdapter.Fill(dbTbl)
            cb.DataSource = dbTbl 'Datasource prüfen
            ' Column 0 (IK) is the value that GetCritForSendBlockFilesBuild reads through
            ' SelectedValue; column 1 (Bez) is the visible text.
            cb.ValueMember = dbTbl.Columns(0).ColumnName
            cb.DisplayMember = dbTbl.Columns(1).ColumnName
            cb.SelectedValue = DBNull.Value
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        Finally
            sbDBCon.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the WHERE fragment for RezHead from the criteria controls. Each active criterion adds
    ''' " AND ...", the leading "AND " is stripped, and the result is wrapped together with fixed
    ''' base conditions. An empty return means invalid input or a cancelled confirmation, and every
    ''' caller then stops. Message boxes may be shown here, so callers get user interaction as a
    ''' side effect.
    ''' </summary>
    Friend Function GetCritForSendBlockFilesBuild() As String
        Dim retval As String
        Dim strResult As String = String.Empty
        Try
            Dim strIK As String
            ' SelectedValue is Nothing when the typed text matches no list entry; the typed text
            ' is then used as the IK.
            If cboRezAbrIK_Crit.SelectedValue IsNot Nothing Then
                strIK = cboRezAbrIK_Crit.SelectedValue.ToString
            Else
                strIK = cboRezAbrIK_Crit.Text
            End If
            ' Only 7 or 9 digits are accepted; a non-empty value of any other length is rejected
            ' below, and an empty value (for example "(alle)") adds no IK filter.
            If strIK.Length = 7 Or strIK.Length = 9 Then
                If Not IsNumeric(strIK) Then
                    MsgBox("Die IK muss numerisch sein!")
                    retval = String.Empty
                    Return retval
                Else
                    ' Both IK lengths are matched. A 9-digit IK "301234567" gives IN(301234567,
                    ' 1234567) by dropping the first two digits; a 7-digit IK gives itself plus
                    ' its 9-digit form from FormatIKNrToLen9 with prefix "30".
                    If strIK.Length = 9 Then
                        'als PRez-Document-Empfänger prüfen wir sowohl auf die 9 stellige wie auch auf die 7-stellige Version
                        strResult = strResult & " AND RezHead.RezAbrIK IN(" & strIK & ", " & strIK.Substring(2) & ")"
                    Else
                        strResult = strResult & " AND RezHead.RezAbrIK IN(" & strIK & ", " & clsFiveRxSendDocBuilder.FormatIKNrToLen9(strIK, "30") & ")"
                    End If
                End If
            ElseIf strIK.Length > 0 Then
                MsgBox("Die IK muss mindeststens 7-stellig und höchstens 9-stellig sein!")
                retval = String.Empty
                Return retval
            End If
            ' The filter is used only when the trimmed text starts with a digit; otherwise the
            ' entry is silently ignored rather than rejected.
            If txteRezTransNo_Crit.Text.Trim.Length > 0 Then 'Kriterium zunächst ab 1 Stelle akzeptieren
                If IsNumeric(txteRezTransNo_Crit.Text.Trim.Substring(0, 1)) Then
                    strResult = strResult & " AND RezHead.eRezTransNo IN (" & BuildTransNoSQLList(txteRezTransNo_Crit.Text) & ")"
                End If
            End If
            If dtmRezPrintDatVon_Crit.Checked Then
                ' The date text is produced by clsToolsDiv.CreateSQLDate in its MS Access form;
                ' "from" and "to" are both inclusive.
                strResult = strResult & " AND RezHead.RezPrintDat>=" & clsToolsDiv.CreateSQLDate(Me.dtmRezPrintDatVon_Crit.Value, clsToolsDiv.sqlLangEnum.sqlLang_MSAccess)
            End If
            If dtmRezPrintDatBis_Crit.Checked Then
                strResult = strResult & " AND RezHead.RezPrintDat<=" & clsToolsDiv.CreateSQLDate(Me.dtmRezPrintDatBis_Crit.Value, clsToolsDiv.sqlLangEnum.sqlLang_MSAccess)
            End If
            If dtmeRezTimeStamp_Crit.Checked Then
                ' The comparison operator comes as text from dtmeRezTimeStampOp_Crit, and the
                ' value is compared as a quoted string such as '2013-01-01T00:00:00.000' rather
                ' than as a date literal.
                strResult = strResult & " AND RezHead.eRezTimeStamp" & dtmeRezTimeStampOp_Crit.Text & "'" & dtmeRezTimeStamp_Crit.Value.ToString("yyyy-MM-ddTHH:mm:ss.fff") & "'"
            End If
            'NEU: hier auch nach Rezept-Typ filtern: GKV/PKV differenzieren
            Dim strRezTyps As String = ""
            If cbxGKV.CheckState = CheckState.Checked Then
                ' GKV covers two type IDs (normal and the Sprechstundenbedarf variant); PKV adds
                ' one more after a leading comma.
                strRezTyps = CInt(RezTypEnum.rezTypID_GKV) & "," & CInt(RezTypEnum.rezTypID_GKV_SprechBed)
            End If
            If cbxPKV.CheckState = CheckState.Checked Then
                strRezTyps = strRezTyps & "," & CInt(RezTypEnum.rezTypID_PKV)
            End If
            ' Removes the leading comma left when only PKV is checked, so ",X" becomes "X"; with
            ' both checked the list is "G1,G2,X".
            strRezTyps = strRezTyps.Trim(","c)
            ' At least one type must be checked, so every valid result carries a RezTypID filter.
            If strRezTyps.Length > 0 Then
                strRezTyps = "RezHead.RezTypID IN(" & strRezTyps & ")"
            Else
                MsgBox("Die Sie müssen mindestens einen der beiden möglichen Rezepttypen (GKV / PKV) aktivieren!")
                retval = String.Empty
                Return retval
            End If
            strResult = strResult & " AND " & strRezTyps
            ' Checked by default, so prescriptions that already have a billing hand-over date are
            ' left out. Unchecking it requires a Yes here on every build, and No aborts with an
            ' empty result.
            If cbxRezAbrAbgDatExcludeNotNULL.Checked Then
                strResult = strResult & " AND RezHead.RezAbrAbgDat IS NULL"
            Else
                'Rückfragen, ob der Filter wirklich entfernt werden soll!!!
                Dim mbRes As MsgBoxResult = MsgBox("Achtung, Sie haben den Filter für bereits abgegebene Rezepte aufgehoben!" & vbNewLine & "Sind Sie sicher?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
                Select Case mbRes
                    Case MsgBoxResult.No
                        strResult = String.Empty
                        retval = strResult
                        Return retval
                    Case Else
                End Select
            End If
            'NEU: SQL-Kriterium
            If txtSQL_Crit.Text.Length > 0 Then
                ' In AND mode the free SQL is added in brackets. Otherwise, after OK, it replaces
                ' everything built so far (IK, dates, types and hand-over filter); Cancel yields
                ' an empty result.
                If cbxSQL_AND_Crit.Checked Then
                    strResult = strResult & " AND (" & txtSQL_Crit.Text & ")"
                Else
                    Dim mbrSQL As MsgBoxResult = MsgBox("Achtung: Es werden nur die Speziellen SQL-Criterien für die Auswahl verwendet!" & "Ist dies so beabsichtigt?", MsgBoxStyle.OkCancel)
                    If mbrSQL = MsgBoxResult.Cancel Then
                        strResult = String.Empty
                    Else
                        strResult = txtSQL_Crit.Text
                    End If
                End If
            End If

            ' Every appended fragment starts with " AND ", so after Trim the text starts with "AND
            ' ". Mid is 1-based, so position 5 keeps everything after those four characters. Free
            ' SQL that replaced the criteria is left as entered.
            strResult = strResult.Trim
            If strResult.StartsWith("AND ") Then
                strResult = Mid(strResult, 5).Trim
            End If

            If strResult.Length > 0 Then
                ' The fixed conditions are always added to a non-empty result: a positive
                ' RezAbrIK, an existing transaction number, stored XML, and at least one detail
                ' line with PosNo 1. Example result: "(RezHead.RezTypID IN(...) AND
                ' RezHead.RezAbrAbgDat IS NULL) AND (RezHead.RezAbrIK>0 AND ...)".
                strResult = "(" & strResult & ") AND (" & "RezHead.RezAbrIK>0 AND RezHead.eRezTransNo IS NOT NULL AND RezHead.eRezXML IS NOT NULL AND " & "EXISTS(SELECT * FROM RezDet WHERE RezDet.RezID=RezHead.RezID AND RezDet.PosNo=1)" & ")"
            End If
            retval = strResult
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            retval = String.Empty
        End Try
        Return retval
    End Function


    ''' <summary>
    ''' Turns free input such as "12, 345;6789" into a quoted SQL list. Non-digits become spaces
    ''' ("12  345 6789"), runs of spaces are collapsed, and the text is split into tokens. Each
    ''' token is left-padded with nine zeros and cut to its last clsFiveRxDiv.conLenTransNo
    ''' characters, so numbers match the fixed-width stored form. The caller only invokes it when
    ''' the input starts with a digit, so at least one token exists.
    ''' </summary>
    Private Function BuildTransNoSQLList(strTransNoListInput As String) As String
        Dim retVal As String
        Dim strResult As String = String.Empty
        Try
            strResult = System.Text.RegularExpressions.Regex.Replace(strTransNoListInput, "[^\d]", " ").Trim()
            ' A double space can never be at index 0 because the string was trimmed, so "> 0"
            ' still finds every remaining double space.
            While strResult.IndexOf("  ") > 0
                strResult = strResult.Replace("  ", " ")
            End While
            Dim TransNoArray() As String = Split(strResult, " ")
            For lngCnt As Integer = 0 To UBound(TransNoArray)
                TransNoArray(lngCnt) = "'" & Strings.Right(("000000000" & TransNoArray(lngCnt)), clsFiveRxDiv.conLenTransNo) & "',"
            Next lngCnt
            ' Each element ends with a comma; Concat joins them and Trim drops only the final one,
            ' giving "'...','...'".
            strResult = String.Concat(TransNoArray).Trim(","c)
            retVal = strResult
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            retVal = String.Empty
        End Try
        Return retVal
    End Function


    ''' <summary>
    ''' Order of steps: store a typed block size, warn about unsent files, confirm TEST mode, build
    ''' and check the criteria, load the matching prescriptions, then write the block files.
    ''' Returning early after any confirmation or a failed criteria check leaves no new files
    ''' behind, though a block size that was entered has already been saved by then.
    ''' </summary>
    Private Sub btnBuildPRezDoc_Click(sender As Object, e As EventArgs) Handles btnBuildPRezDoc.Click
        Dim objDocBuilder As New clsFiveRxSendDocBuilder

        Dim intBlockFileCnt As Integer = 0
        Dim strCrit As String = String.Empty
        Dim intBlockSize As Integer = 1
        Dim blnTestOnly As Boolean
        Dim intSendBlockSize As Integer = 0
        Try
            'Neu: Wenn im txtSendBlockSize eine Zahl eingegeben wurde, dann als neue Einstellung speichern:
            If IsNumeric(txtSendBlockSize.Text) Then
                intSendBlockSize = Integer.Parse(txtSendBlockSize.Text)
                ' Typed values are capped before saving; a non-numeric entry leaves the saved size
                ' unchanged.
                intSendBlockSize = Math.Min(intSendBlockSize, conMaxSendBlockSizeAllowed)  'kein Sendeblock größer als 300
                My.Settings.SendBlockSize = intSendBlockSize
                My.Settings.Save()
            End If

            ' The list is not refreshed here, so the count reflects the last time
            ' FillToSendFilesListBox ran; the default answer is No.
            If lbxToSendFilesList.Items.Count > 0 Then
                Dim msbResSendFiles As MsgBoxResult = MsgBox("Es liegen offensichtlich noch " & lbxToSendFilesList.Items.Count & " Dateien zum Versenden im -ToSend- Ordner." & vbNewLine & "Diese sollten Sie besser zunächst versenden." & vbNewLine & "Möchten Sie dennoch schon weitere Sendedaten generieren?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2)
                If msbResSendFiles = MsgBoxResult.No Then Exit Sub
            End If
            ClearWebBrowserControl()
            blnTestOnly = cbxMarkAsTEST.Checked
            If blnTestOnly Then 'Zusätzliche Rückfrage, ob man wirklich dafür ist
                Dim msbResTestQuested As MsgBoxResult = MsgBox("Mit TEST-Kennzeichen arbeiten?", MsgBoxStyle.YesNo)
                If msbResTestQuested = MsgBoxResult.No Then Exit Sub
            End If
            strCrit = GetCritForSendBlockFilesBuild()
            If strCrit.Length = 0 Then
                MsgBox("Sie müssen bitte zunächst gültige Kriterien festlegen, für welche Rezepte Sie die Sendedaten generieren möchten!")
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            objDocBuilder.LoadSendeRezeptData(strCrit)
            ' Read back from the settings and capped again, because the stored value may come from
            ' the config file rather than from the text box.
            intBlockSize = My.Settings.SendBlockSize
            intBlockSize = Math.Min(intBlockSize, conMaxSendBlockSizeAllowed)  'kein Sendeblock größer als 300
            ' Returns the number of block files written, which is shown to the user; the list box
            ' is not refilled here, so the new files appear only after a refresh.
            intBlockFileCnt = objDocBuilder.BuildSendePRezeptBlockFiles(intBlockSize, "", blnTestOnly)  'Sendeblock-Größe besser vom User abfragen lassen? Ist aber vermutlich auch nicht sooo wichtig, genauso gut kann man die maximale Größe hier generell auf 300 setzen. So bekommt man die meisten Lieferungen schnell am Tag und der Server wird nur langsam belastet. Bei größeren Sende-Paketen nehmen die Bearbeitungszeiten ansonsten rapide zu
            Me.Cursor = Cursors.Default
            MsgBox(intBlockFileCnt & " Sendeblöcke erstellt")
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same criteria as building, but shows the loaded prescription table in a separate
    ''' grid window instead of writing files. The GesamtBrutto and GesamtZuzahl columns must exist
    ''' in RpDataTable, otherwise the formatting throws and the catch reports it.
    ''' </summary>
    Private Sub ShowRezListOnCurCrit()
        Dim strCritSQL As String = ""
        Dim objDocBuilder As New clsFiveRxSendDocBuilder
        Dim frmRpList As frmRpListShow
        Try
            Me.Cursor = Cursors.WaitCursor

            'hier wie oben die Rezeptliste on screen aufbauen und editierbar bleiben
            strCritSQL = GetCritForSendBlockFilesBuild()
            If strCritSQL.Length = 0 Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            objDocBuilder.LoadSendeRezeptData(strCritSQL)
            frmRpList = New frmRpListShow
            With frmRpList.ctlRpList
                .DataSource = objDocBuilder.RpDataTable
                .Columns("GesamtBrutto").DefaultCellStyle.Format = "C"
                .Columns("GesamtZuzahl").DefaultCellStyle.Format = "C"
            End With

            frmRpList.Show()

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    'NEU, zum Testen:
    Private Sub test_Click(sender As Object, e As EventArgs)
    End Sub


    Private Function testTMP() As Integer

    End Function
    ''' <summary>
    ''' Asks for confirmation only when more than one file is checked; with one or none it goes
    ''' straight to the sender. The browser and progress labels are cleared first so the run's own
    ''' output is what remains visible.
    ''' </summary>
    Private Sub btnSendFilesToServer_Click(sender As Object, e As EventArgs) Handles btnSendFilesToServer.Click
        Dim objSender As New clsFiveRxSender

        Dim intSentCnt As Integer = 0
        Try
            If lbxToSendFilesList.CheckedItems.Count > 1 Then
                Dim msbRes As MsgBoxResult = MsgBox("Jetzt " & lbxToSendFilesList.CheckedItems.Count & " Sende-Blocks versenden?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
                If msbRes = MsgBoxResult.No Then Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            ClearWebBrowserControl()
            ClearProgressInfos()
            intSentCnt = objSender.SendSelectedBlockFiles()
            Me.Cursor = Cursors.Default
            MsgBox(intSentCnt & " Sende-Block-Files bearbeitet")
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Requires a non-empty, numeric transaction number; the creation year is passed as typed and
    ''' the third argument is always empty.
    ''' </summary>
    Private Sub btnStorniereRezept_Click(sender As Object, e As EventArgs) Handles btnStorniereRezept.Click
        Dim objStorno As New clsFiveRxStorno

        Try
            ClearWebBrowserControl()
            If txtStornoTransaktionsNr.Text.Trim.Length = 0 Then
                MsgBox("Bitte zuerst eine Transaktionsnummer eingeben!")
                Exit Sub
            ElseIf Not IsNumeric(txtStornoTransaktionsNr.Text.Trim) Then
                MsgBox("Bitte zuerst eine NUMERISCHE Transaktionsnummer eingeben!")
                Exit Sub
            Else
                Me.Cursor = Cursors.WaitCursor
                Call objStorno.StorniereRezept(txtStornoTransaktionsNr.Text.Trim, txtStornoErstellungsJahr.Text.Trim, "")

                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The mode comes from the Tag of the checked radio button in optStatusPer ("perLieferID",
    ''' "perStatus" or "perRezeptID"). If none is checked, no Case matches and nothing is loaded.
    ''' Every child of optStatusPer must be a RadioButton, otherwise the typed loop variable throws.
    ''' </summary>
    Private Sub btnLadeStatusRezept_Click(sender As Object, e As EventArgs) Handles btnLadeStatusRezept.Click
        Dim objStatus As New clsFiveRxStatus
        Dim strLadeStatusPer As String = String.Empty
        Dim strFilter As String = String.Empty
        Try
            ClearWebBrowserControl()
            For Each rdb As RadioButton In Me.optStatusPer.Controls
                If rdb.Checked Then
                    strLadeStatusPer = rdb.Tag
                    Exit For
                End If
            Next

            Me.Cursor = Cursors.WaitCursor

            Select Case strLadeStatusPer
                Case "perLieferID"
                    strFilter = cboLieferIDStatusFilter.Text
                    ' The filter text is passed to clsToolsDiv.GetAlternativeValue together with
                    ' "ALLE" before it is used; filter arguments that do not apply to the chosen
                    ' mode are passed as "ALLE".
                    Call clsToolsDiv.GetAlternativeValue(strFilter, "", "ALLE", True)
                    Call objStatus.LadeStatusRezept(strLadeStatusPer, Me.txtLieferId.Text.Trim, strFilter, "ALLE", "transaktionsNummer", "", "")

                Case "perStatus"
                    strFilter = cboStatusFilter.Text
                    Call clsToolsDiv.GetAlternativeValue(strFilter, "", "ALLE", True)
                    Call objStatus.LadeStatusRezept(strLadeStatusPer, "", "ALLE", strFilter, "transaktionsNummer", "", "")

                Case "perRezeptID"
                    ' Only this mode sends a transaction number (formatted by
                    ' clsFiveRxDiv.FormatTransaktionsNummer) and a creation year.
                    Call objStatus.LadeStatusRezept(strLadeStatusPer, "", "ALLE", "ALLE", "transaktionsNummer", clsFiveRxDiv.FormatTransaktionsNummer(Me.txtTransaktionsNr.Text.Trim), Me.txtStatusErstellungsJahr.Text.Trim)

            End Select

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Fires on every check; the warning is shown only when the box becomes checked, and building
    ''' asks again for confirmation.
    ''' </summary>
    Private Sub cbxMarkAsTEST_CheckedChanged(sender As Object, e As EventArgs) Handles cbxMarkAsTEST.CheckedChanged
        If cbxMarkAsTEST.Checked Then
            MsgBox("Wichtiger Hinweis: Dies ist eine Funktion, die zwar offiziell für FiveRx vorgesehen ist, aber von vielen Rechenzentren ignoriert wird!" & vbNewLine & "In diesen Fällen gilt die Sendung dann trotz TEST-Kennzeichen als -ECHTE- Sendung!" & vbNewLine & "Fragen Sie VORHER Ihr Rechenzentrum, ob das Element <test> im Header auch entsprechend unterstützt wird!")
        End If
    End Sub

    ''' <summary>
    ''' Startup order: title, expiry check, criteria reset, file list, settings into the controls,
    ''' block size, IK combo, current year for status and cancellation, start page. ConfigChanged is
    ''' reset near the end because loading the settings fires the TextChanged handlers that set it.
    ''' InitDone is set last so tab changes during startup never ask to save.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = Application.ProductName & " | " & Application.ProductVersion & " | " & Application.CompanyName

            'Hier zuerst das Verfallsdatum überprüfen!
            Dim blnTermCheck_OK As Boolean = CheckApplTermDat()
            ' A failed check only disables the action buttons; the form still loads.
            If Not blnTermCheck_OK Then
                MsgBox("Achtung das Ablaufdatum des Programms ist überschritten")
                Call Me.EnableAllButtons(False)
            End If

            Call Me.ResetSendBlockFilesCrit()
            Call Me.FillToSendFilesListBox(True, True) 'per default mal alle Dateien checked

            LoadCurConfigToForm()

            Me.txtSendBlockSize.Text = My.Settings.SendBlockSize.ToString 'die Standard-Vorgabe aus der Config vorbelegen

            FillIKCombo(cboRezAbrIK_Crit)
            txtStatusErstellungsJahr.Text = Year(Now).ToString
            txtStornoErstellungsJahr.Text = Year(Now).ToString
            WebBrowser1.Navigate(My.Settings.ApplInitBrowserURL)

            ConfigChanged = False
            InitDone = True 'Das Tab-Control reagiert ab sofort auf einen Wechsel und prüft ggf auf Konfigurations-Änderungen
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Only names listed in the Select are run. "EnableAllButtons" is invoked by name with True,
    ''' which undoes the button lock set when the expiry check fails.
    ''' </summary>
    Private Sub btnRunSpecAct_Click(sender As Object, e As EventArgs) Handles btnRunSpecAct.Click
        Dim strAct As String = txtSpecAct.Text.Trim
        Try
            If strAct.Length = 0 Then Exit Sub
            Select Case strAct
                Case "EnableAllButtons"
                    Call CallByName(Me, strAct, CallType.Method, True)
                Case Else
                    MsgBox("Unbekannter Befehl!")
            End Select
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' Shows only the path part of the loaded address, without scheme, host or query.
        txtBrowserURL.Text = WebBrowser1.Url.AbsolutePath
    End Sub

    ''' <summary>
    ''' Items hold full file paths, so the clicked send-block XML file opens directly in the
    ''' embedded browser.
    ''' </summary>
    Private Sub lbxToSendFilesList_MouseClick(sender As Object, e As MouseEventArgs) Handles lbxToSendFilesList.MouseClick
        Dim strCurToSendFileName As String = String.Empty
        Try
            If lbxToSendFilesList.SelectedIndex < 0 Then Exit Sub
            strCurToSendFileName = lbxToSendFilesList.Items(lbxToSendFilesList.SelectedIndex).ToString
            WebBrowser1.Navigate(strCurToSendFileName)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of items changed, or -1 if setting a state throws.
    ''' </summary>
    Friend Function SetAllToSendFilesCheckState(intCheckState As CheckState) As Long
        Dim retVal As Long
        Dim intCnt As Integer = 0
        Try
            For intIdx As Integer = 0 To lbxToSendFilesList.Items.Count - 1
                lbxToSendFilesList.SetItemCheckState(intIdx, intCheckState)
                intCnt += 1
            Next
            retVal = intCnt
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            retVal = -1
        End Try
        Return retVal
    End Function


    'NEU: Alle "ToSend"-Files aktivieren:
    Private Sub btnSetAllToSendFilesChecked_Click(sender As Object, e As EventArgs) Handles btnSetAllToSendFilesChecked.Click
        SetAllToSendFilesCheckState(CheckState.Checked)
    End Sub

    Private Sub btnSetAllToSendFilesUnChecked_Click(sender As Object, e As EventArgs) Handles btnSetAllToSendFilesUnChecked.Click
        SetAllToSendFilesCheckState(CheckState.Unchecked)
    End Sub

    'NEU: "ToSend"-Files löschen
    Private Sub btnDeleteToSendFiles_Click(sender As Object, e As EventArgs) Handles btnDeleteToSendFiles.Click
        Dim strPath As String = String.Empty
        Dim intFileCnt As Integer = 0
        Try
            Dim mbr As MsgBoxResult = MsgBox("Die Dateien im -ToSend- Ordner löschen?" & vbNewLine & "Sie können diese dann anschließend ggf. neu generieren.", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
            If mbr = MsgBoxResult.No Then Exit Sub
            strPath = My.Settings.FiveRxToSendFolderFullPath
            For Each fileItem As System.IO.FileInfo In New System.IO.DirectoryInfo(strPath).GetFiles("*.*.xml")
                If fileItem.Name Like g_conSendBlockFileNamePattern Then
                    fileItem.Delete()
                    intFileCnt += 1
                End If
            Next fileItem
            Call FillToSendFilesListBox(True, True)

            MsgBox(intFileCnt.ToString & " Dateien im Ordner " & strPath & " gelöscht.")
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        OpenToSendFolder()
    End Sub


    ''' <summary>
    ''' The folder path is quoted so that paths containing spaces reach Explorer as a single
    ''' argument.
    ''' </summary>
    Friend Sub OpenToSendFolder()
        Dim strPath As String = String.Empty
        Dim strLastResult As String = String.Empty
        Try
            strPath = My.Settings.FiveRxToSendFolderFullPath
            strLastResult = "Explorer.exe " & """" & strPath & """"
            strLastResult = Shell(strLastResult, AppWinStyle.NormalFocus)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnRefreshToSendFilesList_Click(sender As Object, e As EventArgs) Handles btnRefreshToSendFilesList.Click
        Call FillToSendFilesListBox(True, True)
    End Sub

    Private Sub btnOpenConfigInIE_Click(sender As Object, e As EventArgs) Handles btnOpenConfigInIE.Click
        Try
            ' The settings file lives next to the executable under the executable's name plus
            ' ".config".
            Dim strConfigFullPath As String = Application.ExecutablePath & ".config"
            Call clsToolsDiv.StartIE(strConfigFullPath)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnOpenConfigInNotepad_Click(sender As Object, e As EventArgs) Handles btnOpenConfigInNotepad.Click
        Dim strConfigFullPath As String
        Dim strCmdLine As String = String.Empty
        Try
            strConfigFullPath = Application.ExecutablePath & ".config"
            strCmdLine = "Notepad.exe " & """" & strConfigFullPath & """"
            Shell(strCmdLine, AppWinStyle.NormalFocus)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnSaveApplConfig_Click(sender As Object, e As EventArgs) Handles btnSaveApplConfig.Click
        Call SaveCurConfigFromForm()
    End Sub

    ''' <summary>
    ''' Starts the dialog in the folder of the database path found in the registry, falling back to
    ''' the executable's location, and suggests the usual database file name. When the to-send path
    ''' is still empty, it proposes "eRezTrans\ToSend\" next to the chosen database, with a trailing
    ''' backslash.
    ''' </summary>
    Private Sub btnOpenFileDlgSBMainDB_Click(sender As Object, e As EventArgs) Handles btnOpenFileDlgSBMainDB.Click
        Dim strPath As String = String.Empty
        Dim dlgOpenFile As New OpenFileDialog
        Try
            strPath = GetSBDatFullPathFromRegistry()
            If strPath.Length = 0 Then
                strPath = IO.Directory.GetParent(Application.ExecutablePath).FullName
            End If
            dlgOpenFile.InitialDirectory = IO.Directory.GetParent(strPath).FullName
            dlgOpenFile.CheckFileExists = True
            dlgOpenFile.CheckPathExists = True
            dlgOpenFile.DefaultExt = ".mdb"
            dlgOpenFile.FileName = "SBDat2k.mdb"
            Dim dlgRes As DialogResult = dlgOpenFile.ShowDialog()
            If dlgRes = DialogResult.OK Then
                strPath = dlgOpenFile.FileName
                If strPath.Length > 0 Then
                    txtSetSBDatFullPath.Text = strPath
                End If
                If txtSetFiveRxToSendFolderFullPath.Text.Length = 0 Then
                    'dann automatisch auch den vorgeschlagenen Pfad für die Dateien vorbelegen!
                    txtSetFiveRxToSendFolderFullPath.Text = IO.Path.Combine(IO.Directory.GetParent(strPath).FullName, "eRezTrans\ToSend\")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Appends a trailing backslash so the chosen folder has the same form as the path proposed in
    ''' the database dialog.
    ''' </summary>
    Private Sub btnOpenFolderDlgFiveRxToSendFolderFullPath_Click(sender As Object, e As EventArgs) Handles btnOpenFolderDlgFiveRxToSendFolderFullPath.Click
        Dim strPath As String = String.Empty
        Dim dlgFolderBrowser As New FolderBrowserDialog
        Try
            Dim dlgRes As DialogResult = dlgFolderBrowser.ShowDialog
            If dlgRes = DialogResult.OK Then
                strPath = dlgFolderBrowser.SelectedPath
                If strPath.Length > 0 Then
                    If Not strPath.EndsWith("\") Then
                        strPath = strPath & "\"
                    End If
                    txtSetFiveRxToSendFolderFullPath.Text = strPath
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Marked as changed because the auto-configuration results are only in the form until they are
    ''' saved.
    ''' </summary>
    Private Sub btnDoAutoConfig_Click(sender As Object, e As EventArgs) Handles btnDoAutoConfig.Click
        Call LoadAutoConfigByRegistry()
        ConfigChanged = True
    End Sub


    Private Sub btnLoadCurConfigToForm_Click(sender As Object, e As EventArgs) Handles btnLoadConfigDialog.Click
        Call LoadConfigDialog()
    End Sub

    ''' <summary>
    ''' "Save as" is refused while unsaved changes exist, so the exported file always matches the
    ''' saved settings.
    ''' </summary>
    Private Sub btnSaveConfigAsDialog_Click(sender As Object, e As EventArgs) Handles btnSaveConfigAsDialog.Click
        If ConfigChanged Then
            MsgBox("Bitte speichern Sie zunächst die aktuelle Config!")
        Else
            Call SaveConfigAsDialog()
        End If
    End Sub

    Private Sub btnTestWebServiceInIE_Click(sender As Object, e As EventArgs) Handles btnTestWebServiceInIE.Click
        Dim strWebServiceAdress As String = String.Empty
        Try
            strWebServiceAdress = txtSetWebServiceAdress.Text
            If strWebServiceAdress.Length > 0 Then
                Call clsToolsDiv.StartIE(strWebServiceAdress)
            Else
                MsgBox("Bitte zunächst die Adresse eingeben!")
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub cbxRezAbrAbgDatExcludeNotNULL_CheckedChanged(sender As Object, e As EventArgs) Handles cbxRezAbrAbgDatExcludeNotNULL.CheckedChanged
        Try
            If Not cbxRezAbrAbgDatExcludeNotNULL.Checked Then
                MsgBox("Achtung ggf. werden nun auch Rezepte, für die bereits in der Datenbank das Abrechnungs-Abgabe-Datum gesetzt wurde, erneut zum Versenden herangezogen!" & vbNewLine & "Bitte diese Funktion nur ganz bewußt einsetzen!")
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub lbleRezTransNo_Crit_Click(sender As Object, e As EventArgs) Handles lbleRezTransNo_Crit.Click
        txteRezTransNo_Crit.Focus()
        txteRezTransNo_Crit.SelectAll()
    End Sub

    Private Sub lblSQL_Crit_Click(sender As Object, e As EventArgs) Handles lblSQL_Crit.Click
        txtSQL_Crit.Focus()
        txtSQL_Crit.SelectAll()
    End Sub

    Private Sub btnRezListShow_Click(sender As Object, e As EventArgs) Handles btnRezListShow.Click
        Call Me.ShowRezListOnCurCrit()
    End Sub

    Private Sub txtSetSBDatFullPath_TextChanged(sender As Object, e As EventArgs) Handles txtSetSBDatFullPath.TextChanged
        ConfigChanged = True
    End Sub

    Private Sub txtSetFiveRxToSendFolderFullPath_TextChanged(sender As Object, e As EventArgs) Handles txtSetFiveRxToSendFolderFullPath.TextChanged
        ConfigChanged = True
    End Sub

    Private Sub txtSetWebServiceAdress_TextChanged(sender As Object, e As EventArgs) Handles txtSetWebServiceAdress.TextChanged
        ConfigChanged = True
    End Sub

    Private Sub txtSetrzKdNr_TextChanged(sender As Object, e As EventArgs) Handles txtSetrzKdNr.TextChanged
        ConfigChanged = True
    End Sub

    ''' <summary>
    ''' A rejected character in the masked password box also counts as a change.
    ''' </summary>
    Private Sub txtSetpw_MaskInputRejected(sender As Object, e As MaskInputRejectedEventArgs) Handles txtSetpw.MaskInputRejected
        ConfigChanged = True
    End Sub

    Private Sub txtSetpw_TextChanged(sender As Object, e As EventArgs) Handles txtSetpw.TextChanged
        ConfigChanged = True
    End Sub

    Private Sub txtSetapoIk_TextChanged(sender As Object, e As EventArgs) Handles txtSetapoIk.TextChanged
        ConfigChanged = True
    End Sub

    ''' <summary>
    ''' Asks only after startup, only with unsaved changes, and only when the new tab's caption is
    ''' not "Einstellungen"; the check relies on that exact caption. Answering No leaves
    ''' ConfigChanged set, so the question comes back on the next switch away.
    ''' </summary>
    Private Sub tab1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tab1.SelectedIndexChanged
        If InitDone And ConfigChanged Then 'Wenn die Software bereits hochgefahren ist und Config-Änderungen geladen wurden!
            If tab1.SelectedTab.Text <> "Einstellungen" Then 'Wenn zu einem anderen Tab als Settings gewechselt wird
                Dim msbr As MsgBoxResult = MsgBox("Die Einstellungs-Änderungen speichern?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
                If msbr = MsgBoxResult.Yes Then
                    Call mod_Main.SaveCurConfigFromForm()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands the same WHERE fragment used for building to the PRIVABEX form; an empty fragment
    ''' (invalid input or cancelled) opens nothing.
    ''' </summary>
    Private Sub btnStartPRIVABEX_Click(sender As Object, e As EventArgs) Handles btnStartPRIVABEX.Click
        Dim frm As New frmPRIVABEX
        Dim strCrit As String = ""
        Try
            Me.Cursor = Cursors.WaitCursor
            strCrit = GetCritForSendBlockFilesBuild()
            If strCrit.Length = 0 Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            frm = New frmPRIVABEX
            frm.CritForRez = strCrit
            frm.Show()
            frm.WindowState = FormWindowState.Maximized

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The version text is read from strVersion after the call. An empty value or the "$ERROR$"
    ''' marker is shown as it is, and any other value gets a "RESPONSE:" header.
    ''' </summary>
    Private Sub btnLadeVersionFiveRxService_Click(sender As Object, e As EventArgs) Handles btnLadeVersionFiveRxService.Click
        Dim objFiveRxVersion As New clsFiveRxVersion(Me)
        Dim strVersion As String = ""
        Try
            ClearWebBrowserControl()
            Me.Cursor = Cursors.WaitCursor
            objFiveRxVersion.LadeRzVersion(strVersion)
            Me.Cursor = Cursors.Default
            If Not String.IsNullOrEmpty(strVersion) AndAlso strVersion <> "$ERROR$" Then
                strVersion = "RESPONSE:" & vbNewLine & vbNewLine & strVersion
            End If

            MsgBox(strVersion)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub
End Class
