Imports System.Xml
Imports TeldaRix
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsString
Imports TeldaRix.clsNullAndNothing
Imports TeldaRix.clsXML
Imports PelneRexEnums.clsDTrans


Partial Public Class clsDataImport

#Region "Private Fields"

#End Region 'Private Variablen

#Region "Public Functions to Get DTransContext related infos"

  ''' <summary>
  ''' Adds an entry to the table of missing DTrans values.
  ''' </summary>
  ''' <param name="intContextID"></param>
  ''' <param name="strExtID"></param>
  ''' <param name="strIntID"></param>
  ''' <param name="strExtName"></param>
  ''' <param name="strIntName"></param>
  ''' <param name="strRem"></param>
  ''' <param name="blnLookUpExtNameIfNothing">optional boolean</param>
  ''' <remarks>
  ''' History:
  ''' 2015-08-07  1st implement to avoid confusions between DataTypes
  ''' </remarks>
  Public Function InsertDTransValMissing(
                       ByVal intContextID As DTransContextEnum _
                     , ByVal strExtID As String _
                     , ByVal strIntID As String _
                     , Optional ByVal strExtName As String = Nothing _
                     , Optional ByVal strIntName As String = Nothing _
                     , Optional ByVal strRem As String = Nothing _
                     , Optional ByVal blnLookUpExtNameIfNothing As Boolean = True _
                            ) As Boolean
    Dim dr As DataRow = Nothing
    Try
      '2013-01-03 - added Filter only considered "Missing Fld Value"-Entries if clsDTrans.GetDTransContextLookupTblName(intContextID) contains values
      'Wenn der FldValue noch nicht in der FldVal-Quellentabelle vorhanden ist, wird ein entspr. cFldValInitKeyStr + clsDTrans.FldMissingInRawDataIndicatorKeyValue + [intFldNr] gesetzt.
      If strExtID.Contains(FldMissingInRawDataIndicatorKeyValue) Then Return True
      '03.08.2015 1st implement to avoid confusions between DataTypes
      If GetDTransContextShowInMissingDTransValDlg(intContextID) = False Then
        ' Contexts not meant for the missing-values dialog are skipped but still report success.
        Return True
      End If
      ' The duplicate check filters on ExtApplID, ExtSysID, ContextID, ExtID and IntID.
      Dim drs() As DataRow _
          = _dtDTransValMissing.Select("ExtApplID=" & ExtApplID _
                                    & " AND ExtSysID=" & ExtSysID _
                                    & " AND ContextID=" & CInt(intContextID).ToString _
                                    & " AND ExtID=" & clsDataSQLTools.CreateSQLText(strExtID, "NULL") _
                                    & " AND IntID=" & clsDataSQLTools.CreateSQLText(strIntID, "NULL"))
      ' An already recorded value is reported as success, so repeated calls for the same value
      ' add one row at most.
      If drs.Length > 0 Then Return True

      '2014-04-15 - added Pot. to look "Int/ExtVal Name" up in Lookup-Tbl if not provided
      If blnLookUpExtNameIfNothing AndAlso (strExtName Is Nothing) Then

        Dim nDTC As XmlNode = GetDTransContextNode(intContextID)
        Dim strCtxtLkupTbl As String = GetDTransContextLookupTblName(intContextID)
        strExtName = GetExtHumanDisplayName(strCtxtLkupTbl, strExtID, "$notFound$")
      End If

      ' Names are cut to at most 255 characters before they are stored.
      If Not String.IsNullOrEmpty(strExtName) Then strExtName = LeftSubstring(strExtName, 255)
      If Not String.IsNullOrEmpty(strIntName) Then strIntName = LeftSubstring(strIntName, 255)

      dr = dtDTransValMissing.NewRow
      dr.Item("ExtApplID") = ExtApplID
      dr.Item("ExtSysID") = ExtSysID
      dr.Item("ContextID") = intContextID
      dr.Item("ExtID") = strExtID
      dr.Item("IntID") = strIntID
      dr.Item("ExtName") = strExtName
      dr.Item("IntName") = strIntName
      dr.Item("Rem") = strRem

      dtDTransValMissing.Rows.Add(dr)
      Return True
    Catch exC As ConstraintException
      ' A constraint violation, such as a row that duplicates an existing key, counts as
      ' success, so callers get True and no row is added.
      Return True
    Catch ex As Exception
      DisplayError(ex)
      Return False
    End Try
  End Function

  '22.08.2015 - code für den Initial PK FldVal bzw. den temporäre PK-Wert in eine Hilfsfunktion auslagern
  ''' <summary>
  ''' 25.08.2016
  ''' </summary>
  ''' <param name="intDTransContextID"></param>
  ''' <param name="strExtID"></param>
  ''' <param name="blnGetInitKeyWithFirstSepCharOnly"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <DebuggerStepThrough> _
  Public Function CreateDTransValMissingValueStr(ByVal intDTransContextID As DTransContextEnum, ByVal strExtID As String _
                                                 , Optional ByVal blnGetInitKeyWithFirstSepCharOnly As Boolean = False) As String
    If Not blnGetInitKeyWithFirstSepCharOnly Then
      ' With init key "K", context 5 and ExtID "A1", this gives "K~5~A1".
      Return Me.DTransValMissingFldValInitKeyStr & "~" & Convert.ToInt32(intDTransContextID).ToString & "~" & strExtID
    Else
      ' Only the prefix up to the first "~" is returned, which is the same for every value built
      ' above regardless of context and ExtID.
      Return Me.DTransValMissingFldValInitKeyStr & "~"
    End If
  End Function

  '22.08.2015 - code für den Initial PK FldVal bzw. den temporäre PK-Wert in eine Hilfsfunktion auslagern
  ''' <summary>
  ''' 26.08.2016
  ''' </summary>
  ''' <param name="intDTransContextID"></param>
  ''' <param name="strExtID"></param>
  ''' <param name="blnGetInitKeyWithFirstSepCharOnly"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <DebuggerStepThrough> _
  Public Function CreateTmpIDValueStr(ByVal intDTransContextID As DTransContextEnum, ByVal strExtID As String _
                                      , Optional ByVal blnGetInitKeyWithFirstSepCharOnly As Boolean = False) As String
    If Not blnGetInitKeyWithFirstSepCharOnly Then
      ' With init key "T", context 5 and ExtID "A1", this gives "T~5~A1".
      Return Me._TmpIDValInitKeyStr & "~" & Convert.ToInt32(intDTransContextID).ToString & "~" & strExtID
    Else
      ' Only the prefix up to the first "~" is returned, which is shared by every temporary ID
      ' built above.
      Return Me._TmpIDValInitKeyStr & "~"
    End If
  End Function

  '2018-09-14
  ''' <summary>
  ''' Returns the sender field value as string, or Nothing if it counts as DBNull.
  ''' </summary>
  ''' <param name="objSndrFldVal"></param>
  ''' <param name="blnNullStr2DBNull"></param>
  ''' <param name="strDBNullKeyString"></param>
  ''' <param name="blnTrimSndrValFirst"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetSndrFldValOnDBNullSettingsAsString(ByVal objSndrFldVal As Object, ByVal blnNullStr2DBNull As Boolean, ByVal strDBNullKeyString As String, Optional ByVal blnTrimSndrValFirst As Boolean = False) As String
    Try
      Dim str As String = Nothing
      If objSndrFldVal Is Nothing Then Return Nothing
      If objSndrFldVal.Equals(DBNull.Value) Then Return Nothing
      str = objSndrFldVal.ToString
      ' Trimming happens before the empty and key checks, so "  " becomes empty and " NULL " can
      ' match the key.
      If blnTrimSndrValFirst Then str = str.ToString.Trim
      ' An empty string becomes Nothing only when blnNullStr2DBNull is set. Otherwise it is
      ' returned as "".
      If blnNullStr2DBNull = True AndAlso String.IsNullOrEmpty(str) Then Return Nothing
      ' The comparison ignores case, so key "null" matches "NULL". A key of Nothing never
      ' matches.
      If str.Equals(strDBNullKeyString, StringComparison.OrdinalIgnoreCase) Then Return Nothing
      Return str
    Catch ex As Exception
      DisplayError(ex)
      ' On error the raw value is converted as it is, without the null settings.
      Return CStr(objSndrFldVal)
    End Try
  End Function

#End Region 'Public Functions to Get DTransContext related infos

#Region "Private DTransMissingValue related Function(s) and Sub(s)"

  '2018-08-13
  Public Function CreateConstraintInfoMsg(ByVal csList As List(Of Constraint), Optional ByVal intOutputModeID As Integer = 3) As String
    Dim sb As New Text.StringBuilder

    Dim c As Constraint = Nothing
    Dim cUnique As UniqueConstraint = Nothing
    Dim cFK As ForeignKeyConstraint = Nothing
    Dim strColNames As String = ""

    Try
      ' Two passes put all unique constraints before all foreign keys, whatever their order in
      ' csList. Bit 1 of intOutputModeID enables the first pass and bit 2 the second, so the
      ' default 3 prints both.
      For i As Integer = 1 To 2
        For Each c In csList
          strColNames = ""
          ' The type is compared exactly, so subclasses of UniqueConstraint or
          ' ForeignKeyConstraint are not listed.
          If i = 1 AndAlso (intOutputModeID And i) = i AndAlso c.GetType Is GetType(UniqueConstraint) Then
            cUnique = DirectCast(c, UniqueConstraint)
            sb.Append("UniqueConstraint: " & c.ConstraintName)
            If cUnique.IsPrimaryKey Then sb.Append(" (PrimaryKey)")
            sb.Append(" | ")
            sb.Append(cUnique.Table.TableName & ".")
            For Each col As DataColumn In cUnique.Columns
              ' Column names are joined with no separator. Columns A and B on table T give
              ' "T.AB".
              strColNames &= col.ColumnName
            Next
            sb.Append(strColNames).Append(vbCrLf)
          ElseIf i = 2 AndAlso (intOutputModeID And i) = i AndAlso c.GetType Is GetType(ForeignKeyConstraint) Then
            cFK = DirectCast(c, ForeignKeyConstraint)
            sb.Append("ForeignKeyConstraint: " & c.ConstraintName)
            sb.Append(" | ")
            sb.Append(cFK.RelatedTable.TableName & ".")
            strColNames = ""
            For Each col As DataColumn In cFK.RelatedColumns
              strColNames &= col.ColumnName
            Next
            sb.Append(strColNames)
            ' Each foreign key line reads "RelatedTable.cols~+~ChildTable.cols", with the parent
            ' side first.
            sb.Append("~+~")
            sb.Append(cFK.Table.TableName & ".")
            strColNames = ""
            For Each col As DataColumn In cFK.Columns
              strColNames &= col.ColumnName
            Next
            sb.Append(strColNames)
            sb.Append(vbCrLf)
          End If
        Next
      Next
      ' An empty list or a mode matching no constraints gives "". "$ERROR$" marks a failure.
      Return sb.ToString

    Catch ex As Exception
      DisplayError(ex)
      Return "$ERROR$"
    End Try
  End Function

  ''' <summary>
  ''' Inserts a record for a missing key value into a text table.
  ''' </summary>
  ''' <param name="dt">Die Tabelle, in welcher ein Txt-Eintrag mit Dummywerten erzeugt werden soll</param>
  ''' <param name="strPkValue">PKValue des Eintrags</param>
  ''' <returns></returns>
  ''' <remarks>'Nur Insert/Update ( = -Add- bzw. Methode Merge) , (out of Fk-Rel bzgl. löschen od. sonst. Rechten sollen alle records verbleiben)</remarks>
  Private Function InsertFldMissingInRawDataIndicatorKeyValueRecToTextTbl( _
         ByRef dt As DataTable, ByVal strPkValue As String) As Boolean
    Try
      Dim r As DataRow = Nothing
      Dim rDefault As DataRow = Nothing
      ' Find needs a primary key on dt. An existing row for strPkValue leaves the table
      ' unchanged and counts as success.
      If dt.Rows.Find(strPkValue) IsNot Nothing Then Return True
      If dt.Rows.Count > 0 Then
        rDefault = dt.Rows(0)
        r = dt.NewRow
        ' Neue Zeile öffnen und einsetzen
        For Each col As DataColumn In dt.Columns
          r.Item(col.Ordinal) = rDefault.Item(col.Ordinal)
          If col.Unique = True Then
            ' Unique columns get the indicator appended so the copied row does not collide with
            ' row 0. The primary key also gets the suffix here but is overwritten right after.
            r.Item(col.Ordinal) = r.Item(col.Ordinal) & "-" & (Me.FldMissingInRawDataIndicatorKeyValue)
          End If
        Next

        ' Only the first primary key column is set, so the key must be single-column.
        r.Item(dt.PrimaryKey(0).Ordinal) = strPkValue
      Else
        ' The message box blocks until it is closed. After that, only columns that disallow
        ' DBNull get filled.
        MsgBox("Die Tabelle " & dt.TableName & " hat noch keine Datensätze!" _
               & " Es kann daher noch keine Datensatz für den -FldMissingInRawDataIndicatorKeyValue- kopiert werden." _
               & " (Es wird ein Datensatz mit Dummy-Werten eingefügt - evtl. ToDo)")
        r = dt.NewRow
        ' Neue Zeile öffnen und einsetzen
        For Each col As DataColumn In dt.Columns
          If col.Equals(dt.PrimaryKey(0)) Then
            r.Item(col.Ordinal) = strPkValue
          ElseIf col.AllowDBNull = False Then
            If col.DefaultValue Is Nothing OrElse col.DefaultValue Is DBNull.Value Then
              Try
                Dim strDummyVal As String = ""
                Select Case System.Type.GetTypeCode(col.DataType)
                  Case TypeCode.String
                    strDummyVal = "DummyValue for: " & strPkValue
                  Case Else

                End Select
                ' Non-string types get an empty string. If the column rejects it, the error is
                ' only printed to the debug output.
                r.Item(col.Ordinal) = strDummyVal
              Catch ex As Exception
                Debug.Print(ex.Message & "  " & ex.StackTrace)
              End Try
            End If
          End If
        Next
      End If
      ' If Add throws, for example on a constraint, the catch block returns False and no row is
      ' added.
      dt.Rows.Add(r)
      Return True
    Catch ex As Exception
      DisplayError(ex, "TableName:" & dt.TableName)
      Return False
    End Try
  End Function

  ''' <summary>
  '''	Wertet eine Datenmodell-Funktion oder Erweiterungsfunktion aus
  ''' </summary>
  ''' <param name="strFunction">String mit dem Funktionsnamen</param>
  ''' <param name="objRetOnError">Rückgabewert bei Fehler</param>
  ''' <returns></returns>
  ''' <remarks>
  ''' HISTORY
  ''' 2015-11-22  Add RetOnError Parameter / without optional none existing resu gets exception (set default value if nothing)
  ''' </remarks>
  Public Function EvalDataModeValueFunction( _
                      ByVal strFunction As String _
                      , Optional ByVal strTblName As String = "" _
                      , Optional ByVal strFldName As String = "" _
                      , Optional ByVal objRetOnError As Object = "$ERROR$" _
                                            ) As Object
    Try
      ' Names must match exactly, including case and the parentheses. The aliases in each Case
      ' share one call.
      Select Case strFunction
        Case "System.DateTime.Now()", "System.DateTime.Now(s)", "System.DateTime.Now(ss)"
          Return clsDateTime.GetDateTimeOnSecond(True)
        Case "System.DateTime.Now(m)", "System.DateTime.Now(mm)"
          Return clsDateTime.GetDateTimeOnMinute(True)
        Case "System.DateTime.Now(fff)", "System.DateTime.Now(ms)"
          Return clsDateTime.GetDateTimeOnMilliSecond(True)
        Case "System.DateTime.Today()" : Return DateTime.Today
        Case "System.DBNull.Value()" : Return DBNull.Value
        Case "System.Guid.NewGuid()" : Return System.Guid.NewGuid
        Case Else
          ' Unsupported functions throw so that the catch block reports them and returns
          ' objRetOnError, which defaults to "$ERROR$".
          If strFunction.StartsWith("NextInt(") Then Throw New Exception("NextInt(+/-i) noch nicht fertig implementiert")
          If strFunction.StartsWith("$EVAL:") Then Throw New Exception("$EVAL: noch nicht fertig implementiert")
          Throw New Exception("Die angegebene Function:" & strFunction & vbCrLf & "kann (noch) nicht ausgewertetet werden.")
      End Select
    Catch ex As Exception
      DisplayError(ex, "Function: " & strFunction)
      Return objRetOnError
    End Try
  End Function

  <DebuggerStepThrough> _
  Private Function CreateTableDTransColList(ByVal nTblParam As XmlNode _
                                     , ByVal intTranslateColumnModeID As TranslateColumnModeEnum) As List(Of DataColumn)
    Dim colList As New List(Of DataColumn)
    Dim fName As String = GetTblTblName(nTblParam)
    Dim pkFName As String = GetTblPrimKeyFldName(nTblParam)
    Dim colPrimKey As DataColumn = ds_rcvr_trans.Tables(fName).Columns(pkFName)

    Dim nFldDef As XmlNode

    'Abfrage auf Flags
    If (intTranslateColumnModeID And TranslateColumnModeEnum.PrimKeyColOnly) = TranslateColumnModeEnum.PrimKeyColOnly Then
      colList.Add(colPrimKey)
    Else
      For Each col As DataColumn In ds_rcvr_trans.Tables(fName).Columns
        If (intTranslateColumnModeID And TranslateColumnModeEnum.AllButPrimKeyCol) = TranslateColumnModeEnum.AllButPrimKeyCol Then
          nFldDef = GetTblFldNode(nTblParam, col.ColumnName)

          ' A column is included only when its field definition has a nonzero DTransContextID.
          ' Integer.Parse throws on a non-integer value, and nothing here catches it.
          If Integer.Parse(GetTblFldNodeValue(nFldDef, "DTransContextID", "0", "0", False)) <> 0 Then
            colList.Add(col)
          End If
        End If
      Next
    End If
    ' The primary key column is always moved to index 0 when present, including when a context
    ' ID on the key brought it in.
    If colList.Contains(colPrimKey) And colList.IndexOf(colPrimKey) <> 0 Then
      colList.Remove(colPrimKey)
      colList.Insert(0, colPrimKey)
    End If
    Return colList
  End Function

  ''' <summary>
  ''' Behandelt den offenen Reverse DTransVal-Mapping-IstSoll-Abgleich
  ''' </summary>
  ''' <param name="intErrCnt"></param>
  ''' <returns></returns>
  ''' <remarks>ParameterHistory: strExtSysID, strExtApplID nicht als Übergabeparameter verwenden! 
  ''' Statt dessen den Parameter aus der DB auslesen, damit man auf (Reverse)DTransVal-Einträge aller ExtSystems zugreifen kann</remarks>
  Private Function DoReverseMappingDTransVal(Optional ByRef intErrCnt As Integer = 0) As Integer
    Try
      ' The event is raised before the active check, so listeners see this step even when
      ' reverse mapping is off.
      RaiseEvent ImportStepStarted("Start ReverseMappings")
      Dim i As Integer = 0
      If GetReverseMappingActive() = False Then Return 0
      Dim strTableName As String = GetReverseMappingDTransValTblName()
      Dim dt As DataTable = _ds_sndr_raw.Tables(strTableName)
      If dt Is Nothing Then Return 0
      ' The reverse swap works on a copy, so the raw sender table keeps its original
      ' orientation.
      Dim dtCpy As DataTable = dt.Copy
      If ReverseDTransValIntExt(dtCpy, _ExtSysID, _ExtApplID) = -1 _
         Then Return -1
      ' A failed row shows a blocking message, increments intErrCnt and lets the loop continue.
      ' intErrCnt is never reset here, so it accumulates across calls.
      For Each rTgt As DataRow In dtCpy.Rows
        'blnIsVerified Parameter should be default for reverse mapping = true!
        If clsDTrans.SetDTransVal(
                     _cnn_rcvr _
                     , CInt(rTgt.Item("ExtSysID")) _
                     , CType(CInt(rTgt.Item("ContextID")), DTransContextEnum) _
                     , CStr(rTgt.Item("ExtID")) _
                     , CStr(rTgt.Item("IntID")) _
                     , DBNull2NothingString(rTgt.Item("ExtName")) _
                     , DBNull2NothingString(rTgt.Item("IntName")) _
                     , "RevMap" _
                     , True) > 0 Then
          ' Only a result greater than 0 from SetDTransVal counts as written. The return value
          ' is that count, 0 when inactive or the table is absent, and -1 on any exception.
          i += 1
        Else
          MsgBox("Problem beim Insert/Update des Reverse-DTransVal-Mapping" & vbCrLf _
             & rTgt.Item("ExtSysID").ToString & " ~ " _
             & rTgt.Item("ContextID").ToString & " ~ " _
             & rTgt.Item("ExtID") & " ~ " _
             & rTgt.Item("IntID") & " ~ " _
             & rTgt.Item("ExtName") & " ~ " _
             & rTgt.Item("IntName"))
          intErrCnt += 1
        End If
      Next
      Return i
    Catch ex As Exception
      DisplayError(ex)
      intErrCnt += 1
      Return -1
    Finally

    End Try
  End Function

  ''' <summary>
  ''' Swaps internal and external values of the DTransVal rows and sets the given ExtSysID and ExtApplID.
  ''' </summary>
  ''' <param name="dtDTransVal"></param>
  ''' <param name="intExtSysID2Set"></param>
  ''' <param name="intExtApplID2Set"></param>
  ''' <returns></returns>
  ''' <remarks>'Obsolete 2014-04-25, </remarks>
  Private Function ReverseDTransValIntExt(ByVal dtDTransVal As DataTable, ByVal intExtSysID2Set As Integer, ByVal intExtApplID2Set As Integer) As Integer
    Try 'werden Int an Ext getauscht und Ext ID an Int ID
      Dim intCrCnt As Integer = 0
      Dim strSavedIntID As String = ""
      Dim strSavedIntName As String = ""
      Dim intIntIDCol As Integer = dtDTransVal.Columns("IntID").Ordinal
      Dim intIntNameCol As Integer = dtDTransVal.Columns("IntName").Ordinal
      Dim intExtIDCol As Integer = dtDTransVal.Columns("ExtID").Ordinal
      Dim intExtNameCol As Integer = dtDTransVal.Columns("ExtName").Ordinal
      Dim intExtSysIDCol As Integer = dtDTransVal.Columns("ExtSysID").Ordinal
      Dim intExtApplIDCol As Integer = dtDTransVal.Columns("ExtApplID").Ordinal

      '05.05.2013 added ExtNameCol
      For Each r As DataRow In dtDTransVal.Rows
        ' IntID and IntName are saved before being overwritten, because the swap is done in
        ' place. A DBNull IntID makes CStr throw, which returns -1 with earlier rows already
        ' swapped.
        strSavedIntID = CStr(r.Item(intIntIDCol))
        strSavedIntName = DBNull2NothingString(r.Item(intIntNameCol))
        r.Item(intIntIDCol) = r.Item(intExtIDCol)
        r.Item(intIntNameCol) = r.Item(intExtNameCol)

        r.Item(intExtIDCol) = strSavedIntID
        r.Item(intExtNameCol) = strSavedIntName

        'Tausch der ExtSysID (SrcExtSysID - TrgtExtSysID)
        r.Item(intExtSysIDCol) = intExtSysID2Set
        r.Item(intExtApplIDCol) = intExtApplID2Set

        intCrCnt += 1
      Next
      Return intCrCnt

    Catch ex As Exception
      DisplayError(ex)
      Return -1
    End Try
  End Function

#End Region 'Functions and sub(s) to handle DTransVals in Missing-DTransVal table

#Region "OBSOLTE ✓Public Functions to Get DTransContext related infos in others"

  '2018-09-14: Replace by "GetExtHumanDisplayName" if possible

  '2018-09-14
  <DebuggerStepThrough> _
  Public Function GetDTransContextNode(ByVal intDTransContextID As DTransContextEnum) As XmlNode
    ' Returns the first Context child whose ContextID matches, or Nothing.
    Return _nDTransContextSettings.SelectSingleNode("Context[ContextID=" & CInt(intDTransContextID) & "]")
  End Function

  '2018-09-14
  <DebuggerStepThrough> _
  Public Function GetDTransContextNode(ByVal strLookupTblName As String) As XmlNode
    Return _nDTransContextSettings.SelectSingleNode("Context[LookupTblName='" & strLookupTblName & "']")
  End Function

  '2018-09-14
  <DebuggerStepThrough> _
  Public Function GetDTransContextLookupTblHumanDisplaySelect(ByVal intDTransContextID As DTransContextEnum) As String
    Dim strSQLSelectLookupTblHumanDisplay As String = ""
    Try
      Dim nDTransContext As XmlElement = GetDTransContextNode(intDTransContextID)  '16.07.2015 - small fix (added check if Nothing to get Attribute-Value

      ' A missing context gives "" while an exception gives Nothing, so callers can tell the two
      ' apart.
      If nDTransContext IsNot Nothing Then
        strSQLSelectLookupTblHumanDisplay = CStr(GetChildElementInnerTextValue(nDTransContext, "LookupTblHumanDisplaySelect", TypeCode.String, Nothing, "", "", "$NULL$", False, Nothing, "$ERROR$"))
      Else
        strSQLSelectLookupTblHumanDisplay = ""
      End If
      Return strSQLSelectLookupTblHumanDisplay
    Catch ex As Exception
      DisplayError(ex)
      Return Nothing
    End Try
  End Function

  '2018-09-14
  <DebuggerStepThrough> _
  Public Function GetDTransContextExtValHumanDisplayFldExpression(ByVal intDTransContextID As DTransContextEnum) As String
    Dim strExtValHumanDisplayFldExpression As String = ""
    Try
      Dim nDTransContext As XmlElement = GetDTransContextNode(intDTransContextID)
      ' A missing context gives "" and an error gives Nothing.
      If nDTransContext IsNot Nothing Then
        strExtValHumanDisplayFldExpression = CStr(GetChildElementInnerTextValue(nDTransContext, "ExtValHumanDisplayFldExpression", TypeCode.String, Nothing, "", "", "$NULL$", False, Nothing, "$ERROR$"))
      Else
        strExtValHumanDisplayFldExpression = ""
      End If
      Return strExtValHumanDisplayFldExpression
    Catch ex As Exception
      DisplayError(ex)
      Return Nothing
    End Try
  End Function

  '2018-09-14
  <DebuggerStepThrough> _
  Public Function GetDTransContextIntValHumanDisplayFldExpression(ByVal intDTransContextID As DTransContextEnum) As String
    Dim strIntValHumanDisplayFldExpression As String = ""
    Try
      Dim nDTransContext As XmlElement = GetDTransContextNode(intDTransContextID)
      ' A missing context gives "" and an error gives Nothing.
      If nDTransContext IsNot Nothing Then
        strIntValHumanDisplayFldExpression = CStr(GetChildElementInnerTextValue(nDTransContext, "IntValHumanDisplayFldExpression", TypeCode.String, Nothing, "", "", "$NULL$", False, Nothing, "$ERROR$"))
      Else
        strIntValHumanDisplayFldExpression = ""
      End If
      Return strIntValHumanDisplayFldExpression
    Catch ex As Exception
      DisplayError(ex)
      Return Nothing
    End Try
  End Function

#End Region 'Public Functions to Get DTransContext related infos

End Class
