' Prepares an import of sender data into the receiver database and lets callers check afterwards
' whether the import may go ahead. PrepareImport builds a receiver dataset and a text-only sender
' dataset from the import definition, fills the sender text from raw data, and applies the active
' DTransReplVal replacements through DoDTransReplVal. It then reverse-maps values and translates
' sender IDs. After translation it reads _dtDTransValMissing and sets _PrepareDone;
' CheckAllDTransValMissingDone needs that flag before it uses the same table to decide which
' contexts still block the import.
Imports System.Data.Common
Imports TeldaRix.clsDataSQLTools
Imports System.Xml
Imports PelneRexEnums.clsDataExpImpDfn
Imports PelneRexEnums.clsDTrans
Imports System.Globalization
Imports TeldaRix

Partial Public Class clsDataImport
#Region " Declarations "

    '-----Für ReverseMapping-----
#End Region

#Region " Events "
    Public Event SaveToDBFinished As SaveToDBFinishedEventHandler
#End Region

    Public Sub PrepareImport(Optional ByVal blnShowDTransForm As Boolean = True)
        'Receiver-Trans-Dataset erzeugen
        'Daten vom Sender einsammeln (ds-sndr)
        ' --> Mit Text des RoundTripDatasets befüllen
        ' --> ID-Werte in Sender-Texten übersetzen

        Dim xmlNodeTbl As XmlNode = Nothing
        ' Holds the status OpenCnn returns, so the Finally block can close the receiver connection
        ' depending on how it was found.
        Dim DBOpenedBefore As clsDataSQLTools.CnnOpenRetEnum
        Dim dt_sndr As DataTable = Nothing
        Dim dt_rcvr As DataTable = Nothing

        Try
            DBOpenedBefore = OpenCnn(cnn_rcvr)

            'ReceiverTransDataset erstellen
            RaiseEvent ImportStepStarted("Create DataSet on Import-Definition (Step 1)")
            ' Step order matters: the sender text dataset is a definition copy of this receiver
            ' dataset, so the receiver dataset must exist first.
            ds_rcvr_trans = CreateEmptyDataSetOnImpDfn(cnn_rcvr, xmlDocImpDfn, True, "rcvr_trans", True, True, _RelationList)
            RaiseEvent ImportStepStarted("Create DataSet On Import-Definition (Step 2) Then")
            ds_sndr_txt = CreateTextOnlyDataSetDfnCopy(ds_rcvr_trans, True, True, True, True, False, True, False, "sndr_txt")

            'Senderdaten "Text" einlesen
            _LookupTblNamesList = GetTblNameList(clsDataImport.TblTypeEnum.LookupTbl)
            _DataTblNamesList = GetTblNameList(clsDataImport.TblTypeEnum.DataTbl)

            RaiseEvent ImportStepStarted("Read raw sender-data To DataSet")
            ' Fills ds_sndr_txt with the sender's raw values as text. The replacements, reverse
            ' mapping and translation below all work on this dataset.
            TransferSndrRawData2SndrTextData(_ci, True)

            'datenquelle DTransReplVal Replace values as defined and log result
            DoDTransReplVal(_dtDTransReplValLog)

            ' Runs after the replacements, so the display copy already holds the replaced IDs.
            CreateHumanDisplDataSetCopy(_ds_sndr_txt)

            ' Shows a copy taken before translation. The grid after translation shows the live
            ' dataset, so the two states can be compared.
            If ShowDebugForms Then clsTools.ShowDataSetInGrid(ds_sndr_txt.Copy(), "Zub", "MS", "TextOnly", True)

            ' ReverseMapping Booleans und Datums/Zeit Felder aus dem Import definiertem T_SQls
            Dim intRevBoolRefFormatErrCount As Integer = 0
            ' The flag is set before the error count is checked. After a run that threw because of
            ' format errors, a later call of PrepareImport skips reverse mapping.
            If Not _ReverseMappingDone Then
                If DoReverseMappingDTransVal(intRevBoolRefFormatErrCount) >= 0 Then _ReverseMappingDone = True
                If intRevBoolRefFormatErrCount > 0 Then
                    Throw New Exception(intRevBoolRefFormatErrCount.ToString & " Probleme beim DTransVal-Reverse-Mapping!")
                End If
            End If

            ' Any exception thrown from here back up to the Try goes to the Catch, so _PrepareDone
            ' is not set by that call.
            RaiseEvent ImportStepStarted("Translate sender-data")
            If Not TranslateSndrDataSetTxt() Then
                Throw New Exception("Probleme beim Übersetzen der ID-Werte!")
            End If
            If ShowDebugForms Then clsTools.ShowDataSetInGrid(ds_sndr_txt, "Zub", "MS", "TextOnly-Translated", True)
            ' Missing translations don't stop preparation: _PrepareDone is still set below. It is
            ' CheckAllDTransValMissingDone that decides later whether the gaps block the import.
            If _dtDTransValMissing.Rows.Count > 0 Then
                'Uebersetzungs-Form OHNE "FehlendeWertePanel" zeigen
                If blnShowDTransForm Then
                    ' Without edit rights, the editor opens view-only after the message. With edit
                    ' rights, mappings can be edited but no new records inserted.
                    If AllowDTransEdit Then
                        ShowDTransValEditor(clsEnums.PermValEnum.InsertRecProhibited)
                    Else
                        MsgBox("Es müssen vor dem Einlesen neue ID-Werte des Senders aktiv gemappt (zugeordnet) werden." & vbCrLf &
                               "Leider hat die aktuelle Instanz keine Berechtigung für das Bearbeiten der Mappings." & vbCrLf &
                               "Das Einlesen kann daher zunächst nicht erfolgen.")
                        ShowDTransValEditor(clsEnums.PermValEnum.ViewEvaluateOnly)
                    End If
                End If
            Else
            End If
            _PrepareDone = True
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
        Finally
            ' Runs on success and on failure, so the connection opened at the start is always
            ' handed back with its original status.
            CloseCnnIfOpenedBefore(cnn_rcvr, DBOpenedBefore, False)
        End Try
    End Sub
    ''' <summary>
    ''' dtReplLog is ByRef and always receives a new log table. PrepareImport passes its
    ''' _dtDTransReplValLog field, which is replaced on each run with one row per replacement
    ''' applied.
    ''' </summary>
    Private Sub DoDTransReplVal(Optional ByRef dtReplLog As DataTable = Nothing)
        Dim dtDTransReplVal As DataTable
        Dim CurrContextID As DTransContextEnum?
        Dim strTblname As String = ""
        Dim strFldName As String = ""
        Dim strExtIDToBeReplVal As String = Nothing
        Dim strExtIDReplByVal As String = Nothing
        Dim lngNoOfValuesReplaced As Integer
        Dim rowDTransReplVal As DataRow = Nothing

        Try
            dtReplLog = Nothing
            dtReplLog = CreateDataTableDfn(New Object() {
                                           "LogID", GetType(Integer),
                                           "ContextID", GetType(Integer),
                                           "ExtIDToBeReplVal", GetType(String),
                                           "ExtIDReplByVal", GetType(String),
                                           "SuccessInfo", GetType(Integer),
                                           "LogDate", GetType(Date)}, , "DTransReplValLog", "LogID")
            ' Only active rows for the current external system are read. Sorting by ContextID
            ' keeps each context's rows together, so table and field names are looked up once per
            ' run of equal IDs instead of once per row.
            dtDTransReplVal = GetDataTableByReader(_cnn_rcvr, "Select * FROM DTransReplVal WHERE ExtSysID=" & _ExtSysID.ToString & " And Active=" &
                                                   clsDataSQLTools.CreateSQLBoolean(True, _DBSysID) & " ORDER BY ContextID", "", "", "DTransReplVal")
            CurrContextID = Nothing
            For Each rowDTransReplVal In dtDTransReplVal.Rows
                If CurrContextID <> rowDTransReplVal("ContextID") Then
                    CurrContextID = CType(Convert.ToInt32(rowDTransReplVal("ContextID")), DTransContextEnum)
                    strTblname = clsDTrans.GetTblNameFromDTransContextID(_cnn_rcvr, CurrContextID)
                    strFldName = clsDTrans.GetFldNameFromDTransContextID(_cnn_rcvr, CurrContextID)
                End If
                strExtIDToBeReplVal = rowDTransReplVal("ExtIDToBeReplVal").ToString
                strExtIDReplByVal = rowDTransReplVal("ExtIDReplByVal").ToString
                ' Replaces the old value with the new one in the given table and field of the
                ' sender text dataset. The returned count is logged as SuccessInfo, so a value
                ' that was not found shows up in the log as 0.
                lngNoOfValuesReplaced = ReplaceMasterTblPrimKeyVal(_ds_sndr_txt, strTblname, strFldName, strExtIDToBeReplVal, strExtIDReplByVal, True, True, _ci)
                Dim dr_log As DataRow = dtReplLog.NewRow
                dr_log("ContextID") = CurrContextID
                dr_log("ExtIDToBeReplVal") = strExtIDToBeReplVal
                dr_log("ExtIDReplByVal") = strExtIDReplByVal
                dr_log("SuccessInfo") = lngNoOfValuesReplaced
                dr_log("LogDate") = Now
                dtReplLog.Rows.Add(dr_log)
            Next
        Catch ex As Exception
            ' Passes the error on to PrepareImport, whose Catch shows it and skips setting
            ' _PrepareDone.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when preparation hasn't run or an error occurs. Returns True when nothing is
    ''' missing. Otherwise returns True only if every context with missing values has a lookup table
    ''' in the import definition that allows inserting new records.
    ''' </summary>
    Public Function CheckAllDTransValMissingDone(
                                                    Optional ByRef Ret_MissingContextIDList As List(Of DTransContextEnum) = Nothing,
                                                    Optional blnCreateContextNamesString As Boolean = False,
                                                    Optional ByRef strContextNames As String = "",
                                                    Optional blnShowMissingInfoMsg As Boolean = False
                                                ) As Boolean
        'Rückgabewert: False -> noch kein kompletter Import möglich --> Code am Aufrufer unterbrechen
        Try
            ' Reset even on the early False return, so the caller never reads a list left over
            ' from an earlier call.
            Ret_MissingContextIDList = New List(Of DTransContextEnum)
            If Not _PrepareDone Then
                MsgBox("PrepareImport noch nicht ausgeführt!" & vbCrLf &
                       "Es kann daher nicht auf fehlende Mappings (Übersetzungs-Werte) geprüft werden!")
                Return False
            Else
                If _dtDTransValMissing.Rows.Count = 0 Then
                    Return True
                Else
                    ' Reduces the missing-value rows to one row per ContextID. A context missing
                    ' five values is therefore checked once.
                    Dim dtTemp As DataTable = GetDataTableDistinctRows(_dtDTransValMissing,
                                                                           New String() {"ContextID"},
                                                                           "ContextList")
                    For Each rowTemp As DataRow In dtTemp.Rows
                        Dim intContextID As Integer = CInt(rowTemp(0))
                        Dim strLookupTbl As String = GetDTransContextLookupTblName(CType(intContextID, DTransContextEnum))
                        Dim xmlElemTbl As XmlElement = GetTblNode(_xmlDocImpDfn, strLookupTbl)
                        Dim blnIsInsUpdAllowed As Boolean = False
                        ' A context whose lookup table is absent from the import definition always
                        ' counts as blocking.
                        If xmlElemTbl IsNot Nothing Then
                            blnIsInsUpdAllowed = GetInsUpdAllowed(xmlElemTbl, clsDataSQLTools.DataActionEnum.InsOnlyNewRecs)
                        Else
                            blnIsInsUpdAllowed = False
                        End If
                        'Namen des Contextes ermitteln
                        'Prüfung, ob der LookupTbl-Import aktiv ist
                        'Prüfung, ob der LookupTbl-InsDef InsNew erlaubt
                        If Not blnIsInsUpdAllowed Then
                            Ret_MissingContextIDList.Add(CType(intContextID, DTransContextEnum))
                        End If
                    Next
                    If (blnCreateContextNamesString OrElse blnShowMissingInfoMsg) AndAlso
                       Ret_MissingContextIDList.Count > 0 Then
                        Dim strIDList As String = ""
                        For Each Ctx As DTransContextEnum In Ret_MissingContextIDList
                            ' Ctx.ToString("D") gives the numeric value, not the enum name. For
                            ' contexts 3 and 7 the loop yields "3,7," with a trailing comma.
                            ' CutString is applied to that text before it is wrapped as ContextID
                            ' IN (...).
                            strIDList = strIDList & Ctx.ToString("D") & ","
                        Next
                        strIDList = clsString.CutString(strIDList, ",", clsEnums.CutStringLeftRightEnum.Left)
                        strIDList = "ContextID IN (" & strIDList & ")"
                        For Each dr As DataRow In GetDataTableByReader(_cnn_rcvr, "SELECT ContextName FROM DTransContextDfn WHERE " &
                                                                                      strIDList & " ORDER BY ContextName").Rows
                            ' Appends to whatever the caller passed in strContextNames, one
                            ' "-Name" line per context, sorted by name.
                            strContextNames = strContextNames & "-" & dr(0) & vbCrLf
                        Next
                        strContextNames = clsString.CutString(strContextNames, vbCrLf, clsEnums.CutStringLeftRightEnum.Left)
                    End If
                    If blnShowMissingInfoMsg AndAlso Ret_MissingContextIDList.Count > 0 Then
                        MsgBox("Der Import kann noch nicht ausgeführt werden, da noch nicht alle zwingend erforderlichen Mapping-(Übersetzungs-) Einträge vorgenommen wurden!" & vbCrLf & vbCrLf &
                                "Bitte nehmen Sie diese zunächst vor (ggf. müssen Sie dazu zunächst Datensätze In der Receiver-DB anlegen)." & vbCrLf & vbCrLf &
                                "Folgende Contexte müssen im Vorfeld vollständig übersetzt sein:" & vbCrLf &
                                strContextNames)
                    End If
                    Return (Ret_MissingContextIDList.Count = 0)
                End If
            End If
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Exposes _dtActionLog, not the replacement log built by DoDTransReplVal.
    ''' </summary>
    Public ReadOnly Property dtImpLog As DataTable
        Get
            Return _dtActionLog
        End Get
    End Property
End Class
