' Merges several import XML files into one DataSet and builds text-only and display copies of
' DataSets used during import. MergeImportFiles reads each file and gives every table its database
' primary key, so DataSet.Merge matches rows instead of appending them. It then checks the
' MgmtInfo rows with CheckMgmtInfoHomegenity before SetMergedMgmtInfo collapses them into one row.
' CreateHumanDisplDataSetCopy fills the shared _ds_sndr_txt_HumanDispl, which
' GetExtHumanDisplayName reads, so it must run first. The expression memo methods share one
' (table, column, expression) layout for storing column expressions and putting them back.
Imports System.Data.Common
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient

Imports TeldaRix
Imports TeldaRix.clsIO
Imports TeldaRix.clsErrHandler
Imports TeldaRix.clsString

Imports TeldaRix.clsEnums

Imports PelneRexEnums.clsDTrans.DTransContextEnum

Imports TeldaRix.clsDateTime.DateTimeFormatEnum

Imports TeldaRix.clsDataSQLTools

Imports TeldaRix.clsDateTime

Imports PelneRexEnums

Imports TeldaRix.clsEnums.OkProtectionLevelEnum


Partial Public Class clsDataImport

#Region "Member-Deklarationen"


#End Region ' Member-Deklarationen


#Region "Merge existing Import Files"
    ''' <summary>
    ''' Merge the data/datasets of the Import XMLs in the "FilesPathList" List into one dataset
    ''' </summary>
    ''' <param name="cnn">Connection used to look up the primary keys of the tables</param>
    ''' <param name="FilesPathList">List of full pathed filenames to be merged</param>
    ''' <param name="strMergedFileFullPath">the filename including path for the merged file to be created. If "" is passed, no merged file is created</param>
    ''' <param name="strMergedDataSetName">DatasetName to be set for the result dataset of the merge</param>
    ''' <returns>Dataset with merged result</returns>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function MergeImportFiles(ByVal cnn As SqlConnection,
                                     ByVal FilesPathList As List(Of String),
                                     Optional ByVal strMergedFileFullPath As String = "",
                                     Optional ByVal strMergedDataSetName As String = "MergeCollect",
                                     Optional ByVal intExHandlingMode As TeldaRix.clsErrHandler.ExHandlingModeEnum = TeldaRix.clsErrHandler.ExHandlingModeEnum.Normal) As DataSet

        ' ds_merged collects every file, while ds is reused for one file at a time and is emptied
        ' at the end of each pass.
        Dim ds_merged As New DataSet(strMergedDataSetName)
        Dim ds As New DataSet("File")

        ' The result is handed to CloseCnnIfOpenedBefore in the Finally block, so the connection's
        ' state before the call decides what is closed.
        Dim CnnOpenRet As CnnOpenRetEnum = TeldaRix.clsDataSQLTools.OpenCnn(cnn)

        ' Maps a table name to its key column names, separated by ";" for composite keys. It is
        ' filled once per name across all files, so the database is asked only for the first file
        ' that holds a table.
        Dim TblName2PrimKeyColNameListDictionary As New Dictionary(Of String, String)
        Dim objSqlSrvMgmt As New IXLAROSqlSrvMgmt.clsSqlSrvMgmt

        Dim TblName As String

        Try

            ' MgmtInfo is never looked up in the database. Keying it on ExportID keeps one
            ' MgmtInfo row per distinct export in the merged result.
            TblName2PrimKeyColNameListDictionary.Add(_MgmtInfoTblName, "ExportID")

            Dim strFilePathFullName As String = ""
            ' Each entry pairs a document carrying its new MergedTo stamp with the path it is
            ' saved back to.
            Dim StampedDocList As New List(Of Tuple(Of XmlDocument, String))

            For Each strFilePathFullName In FilesPathList

                ' Missing paths are skipped without notice. If every path is missing, an empty
                ' DataSet is returned and, when a path is given, written.
                If Not System.IO.File.Exists(strFilePathFullName) Then
                    Continue For
                End If

                Dim doc As New XmlDocument()
                ' The file is also loaded as an XmlDocument, apart from the DataSet read below, so
                ' the MergedTo node can be tested, appended and saved back.
                doc.Load(strFilePathFullName)

                ' Check if Import-File have been merged in a previous merge process. If so, an exception regarding merging is thrown.
                Dim nodeMergedTo As XmlNode = doc.DocumentElement.SelectSingleNode("MgmtInfo/MergedTo")
                ' A stamp from an earlier merge aborts the whole merge through the Catch, which
                ' reports it and returns Nothing. No file has been stamped yet at that point.
                If nodeMergedTo IsNot Nothing Then
                    Dim strEx As String = "Die Datei" & vbNewLine &
                                          strFilePathFullName & vbNewLine &
                                          "enthält die Info, dass diese bereits in die Datei" & vbNewLine &
                                          nodeMergedTo.InnerText & vbNewLine &
                                          "gemerged wurde!" & vbNewLine &
                                          "Der Merge-Vorgang wird daher nicht vorgenommen."
                    Dim blnExHandlingUseMsgBox As Boolean = False
                    Throw New Exception(strEx)
                End If

                'Merge each import table into the mergedDataSet via its own file dataset
                ds.ReadXml(strFilePathFullName, XmlReadMode.InferSchema)

                ' The loop runs over a copied list because tables without a key are removed from
                ' ds.Tables inside it.
                For Each tabDataTable As DataTable In ds.Tables.Cast(Of DataTable)().ToList()

                    TblName = tabDataTable.TableName

                    Dim DBSchemaName As String = "dbo"
                    Dim TblDBName As String = ""

                    If TblName2PrimKeyColNameListDictionary.ContainsKey(TblName) Then
                        TblName2PrimKeyColNameListDictionary.TryGetValue(TblName, TblDBName)
                    Else
                        ' An empty result is cached as well. Later files then repeat the message
                        ' below without asking the database again.
                        TblDBName = objSqlSrvMgmt.GetTablePrimKeyColName(cnn, TblName, DBSchemaName)
                        TblName2PrimKeyColNameListDictionary.Add(TblName, TblDBName)
                    End If

                    If String.IsNullOrEmpty(TblDBName) Then
                        MsgBox("Primary Key für Tabelle " & TblName & " nicht gefunden bzw. vorhanden! Die Tabelle wird übergangen.")
                        ' The table is dropped from this file's DataSet only, so none of its rows
                        ' reach the merged result.
                        ds.Tables.Remove(TblName)
                    Else
                        Dim KeyColList As New List(Of DataColumn)
                        Dim KeyColumns As String() = TblDBName.Split(";"c)
                        For Each strColumn As String In KeyColumns
                            KeyColList.Add(tabDataTable.Columns(strColumn))
                        Next
                        ' Example: a cached value "OrderID;PosNo" gives a two-column key. With
                        ' keys set, the Merge below updates rows with equal keys instead of adding
                        ' duplicates.
                        tabDataTable.PrimaryKey = KeyColList.ToArray
                    End If

                Next

                ' With preserveChanges False, incoming values overwrite matching rows, so for
                ' equal keys the file later in FilesPathList wins. AddWithKey creates tables and
                ' keys that appear for the first time.
                ds_merged.Merge(ds, False, MissingSchemaAction.AddWithKey)

                If ds.Tables.Contains(_MgmtInfoTblName) Then
                    ' Later merges test only whether MergedTo is present. The stamp therefore
                    ' blocks them even when strMergedFileFullPath is empty and no merged file is
                    ' written.
                    Dim nodeMergedTo_New As XmlNode = doc.CreateElement("MergedTo")
                    nodeMergedTo_New.InnerText = strMergedFileFullPath
                    ' The stamp is written into the source file on disk after the merge has
                    ' completed, so a later merge of this file is refused at the MergedTo check.
                    ' No file is stamped when a later file or the homogeneity check throws.
                    doc.DocumentElement.SelectSingleNode(_MgmtInfoTblName).AppendChild(nodeMergedTo_New)
                    StampedDocList.Add(Tuple.Create(doc, strFilePathFullName))
                End If

                ' Emptying ds lets the next ReadXml infer its schema afresh and keeps this file's
                ' tables from being merged a second time.
                ds.Tables.Clear()

            Next

            ' Test if all MgmtInfos of the Source files (while MERGEing) are the same and keep it, to avoid
            ' building a Mergefile, which can not be imported
            If Not CheckMgmtInfoHomegenity(ds_merged) Then
                ' Thrown before anything is written to disk, so the merged file is not created and
                ' no source file is stamped.
                Throw New Exception("Die MgmtInfos der gemergedten Dateien sind nicht konsistent!")
            End If

            ' Must follow the homogeneity check, because it replaces all MgmtInfo rows with a
            ' single one.
            SetMergedMgmtInfo(ds_merged)

            If Not String.IsNullOrEmpty(strMergedFileFullPath) Then
                CreateDirectory(System.IO.Path.GetDirectoryName(strMergedFileFullPath))
                ' WriteXml without a mode writes data only, without schema. A later merge of this
                ' file infers the schema again, as ReadXml does above.
                ds_merged.WriteXml(strMergedFileFullPath)
            End If

            ' The stamps are saved only after the merged file, if any, has been written.
            For Each StampedDoc As Tuple(Of XmlDocument, String) In StampedDocList
                StampedDoc.Item1.Save(StampedDoc.Item2)
            Next

            Return ds_merged

        Catch ex As Exception
            ' Every failure is reported through DisplayError in the given mode, and the caller
            ' receives Nothing instead of an exception.
            DisplayError(ex, "", intExHandlingMode)
            Return Nothing
        Finally
            CloseCnnIfOpenedBefore(cnn, CnnOpenRet)
        End Try

    End Function
    ''' <summary>
    ''' Collapses the MgmtInfo rows of a merge result into one row that lists the merged ExportIDs
    ''' and carries a new ExportID. The only call here passes no mode, so SetToNow applies.
    ''' </summary>
    Private Sub SetMergedMgmtInfo(ByVal dsMergeResult As DataSet, Optional ByVal MergeMgmtInfoDateMode As MergeMgmtInfoDateModeEnum = MergeMgmtInfoDateModeEnum.SetToNow)

        If Not dsMergeResult.Tables.Contains(_MgmtInfoTblName) Then Exit Sub

        Dim tabMgmtInfo As DataTable = dsMergeResult.Tables(_MgmtInfoTblName)

        ' The column is added before the new row is built, so the row's ItemArray includes it. The
        ' source rows leave it empty.
        tabMgmtInfo.Columns.Add(New DataColumn("MergedExportIDs", GetType(String)))

        Dim drMergedSource As DataRow = Nothing

        Dim strMergedExportIDs As String = ""

        ' At least one row is expected. Example: rows "E1", "E2" and "E3" give "E1|E2|E3|", which
        ' the trim below turns into "E1|E2|E3".
        For Each drMergedSource In tabMgmtInfo.Rows
            strMergedExportIDs = strMergedExportIDs & drMergedSource.Item("ExportID") & "|"
        Next

        ' Cut last seperator
        strMergedExportIDs = strMergedExportIDs.Substring(0, strMergedExportIDs.Length - 1)

        ' Construct mergedMgmtInfo
        Dim drMergedClone As DataRow = tabMgmtInfo.NewRow
        ' drMergedClone starts as an empty new row of tabMgmtInfo. Each mode fills it from one
        ' existing row and decides the ExportDate.
        Dim strExportDate As String

        Select Case MergeMgmtInfoDateMode
            Case MergeMgmtInfoDateModeEnum.SetToNow
                ' SetToNow copies the first row returned by Select and later overwrites its date
                ' with the current time.
                drMergedClone = clsDataSQLTools.CloneDataRow(tabMgmtInfo.Select("", "")(0))
                ' Time-delay to avoid identical taken times for merged time
                Threading.Thread.Sleep(2)
                ' The current time is stored as text, matching the string ExportDate column.
                strExportDate = clsDateTime.FormatDateTimeIXLARO(Now,
                                                              clsDateTime.GetDateFormatString(DateTimeFormatEnum.DateTimeDefaultSepDotsMinutes))

            Case MergeMgmtInfoDateModeEnum.SetToLatest
                ' Takes the row whose ExportDate text sorts highest. Cloning the ItemArray gives
                ' the new row its own array of values.
                drMergedClone.ItemArray = tabMgmtInfo.Select("", "ExportDate DESC")(0).ItemArray.Clone
                ' ExportDate needs no conversions cause it's already a string
                strExportDate = CStr(drMergedClone.Item("ExportDate"))

            Case MergeMgmtInfoDateModeEnum.SetToFirst
                ' Takes the row whose ExportDate text sorts lowest.
                drMergedClone.ItemArray = tabMgmtInfo.Select("", "ExportDate ASC")(0).ItemArray.Clone
                ' ExportDate needs no conversions cause it's already a string
                strExportDate = CStr(drMergedClone.Item("ExportDate"))

            Case Else
                ' Any other enum value aborts. MergeImportFiles catches and reports it.
                Throw New Exception("Ungültiger Wert für MergeMgmtInfoMode")
        End Select

        drMergedClone.Item("ExportDate") = strExportDate
        drMergedClone.Item("MergedExportIDs") = strMergedExportIDs
        ' Example: "E1|E2" is hashed as UTF-8 MD5 and prefixed with "MergeMD5~". The same IDs in
        ' the same order always give the same merged ExportID.
        drMergedClone.Item("ExportID") = "MergeMD5~" & clsMD5.GetStringMD5Hash(strMergedExportIDs, "utf-8", "lower", 0, "-")

        tabMgmtInfo.Rows.Clear()
        tabMgmtInfo.Rows.Add(drMergedClone)
        ' AcceptChanges marks the single remaining row as Unchanged, so no pending added or
        ' deleted rows stay in the table before it is written.
        tabMgmtInfo.AcceptChanges()

    End Sub
    ''' <summary>
    ''' Returns True when there is no MgmtInfo table, or when all its rows agree on the seven listed
    ''' columns. Two different VersionNo values, for example, give two distinct rows and False.
    ''' ExportID and ExportDate are not checked, so they may differ.
    ''' </summary>
    Private Function CheckMgmtInfoHomegenity(ByVal dsMergeResult As DataSet) As Boolean

        If Not dsMergeResult.Tables.Contains(_MgmtInfoTblName) Then Return True

        Dim tabMgmtInfo As DataTable = dsMergeResult.Tables(_MgmtInfoTblName)

        Dim colNameListDistinctCheck() As String =
            {"VersionNo",
            "Theme",
            "ImportStatID",
            "SenderExtApplID",
            "SenderExtSysID",
            "ReceiverExtApplID",
            "ReceiverExtSysID"}

        Dim tabMgmtInfoDistinct As DataTable = TeldaRix.clsDataSQLTools.GetDataTableDistinctRows(tabMgmtInfo, colNameListDistinctCheck)

        If tabMgmtInfoDistinct.Rows.Count <> 1 Then
            Return False
        Else
            Return True
        End If

    End Function
#End Region ' Merge existing Import Files

#Region "DataSet Lade- und Speicher-Operationen"
    ''' <summary>
    ''' Erzeugt aus einer DataSet Definition eine Kopie für verschiedene DataSet-Operationen
    ''' rund um den Text-only Import aus dem Schema-File
    ''' </summary>
    Public Shared Function CreateTextOnlyDataSetDfnCopy(ByVal ds_tpl As DataSet,
                                                        Optional ByVal blnWithPrimKeyCopy As Boolean = True,
                                                        Optional ByVal blnWithRelationsCopy As Boolean = True,
                                                        Optional ByVal blnWithUniqueCopy As Boolean = True,
                                                        Optional ByVal blnWithDftValuesCopy As Boolean = True,
                                                        Optional ByVal blnWithAllowDBNullCopy As Boolean = False,
                                                        Optional ByVal blnWithExpressionCopy As Boolean = True,
                                                        Optional ByVal blnLimitFldLenOnTplFldDataType As Boolean = False,
                                                        Optional ByVal strDSName As String = "") As DataSet

        ' Every column of the copy is typed String. Keys, relations, Unique, defaults, AllowDBNull
        ' and expressions are carried over only as the flags select. By default AllowDBNull is not
        ' copied, so every column accepts nulls.
        Dim tabSndr_txt As DataTable = Nothing
        Dim colSndr_txt As DataColumn = Nothing

        Dim relInsert As DataRelation = Nothing

        ' Example: a template named "Import" yields "Import_txt".
        If strDSName.Length = 0 Then strDSName = ds_tpl.DataSetName & "_txt"

        Dim ds_sndr_txt As New DataSet(strDSName)

        Dim intMaxLenRcvr As Integer = 0
        Dim strMaxLen_sndr_txt As String = Nothing

        Dim Ordinal As Integer = 0

        Try

            For Each tabTpl As DataTable In ds_tpl.Tables
                tabSndr_txt = ds_sndr_txt.Tables.Add(tabTpl.TableName)

                For Each colTpl As DataColumn In tabTpl.Columns
                    colSndr_txt = New DataColumn(colTpl.ColumnName.ToString, GetType(String))

                    If blnLimitFldLenOnTplFldDataType Then
                        intMaxLenRcvr = clsDataSQLTools.GetDataColumnDataTypeMaxStringLength(colTpl)
                    Else
                        ' A MaxLength of -1 means no length limit in ADO.NET.
                        intMaxLenRcvr = -1
                    End If

                    colSndr_txt.MaxLength = intMaxLenRcvr

                    ' Defaultvalue auf den der Template-Spalte setzen - wohl kaum in alten Tabellen möglich und wenn - wahrschl. falsch!
                    If blnWithDftValuesCopy Then
                        ' Template defaults are stored as text because the copy's columns are
                        ' String. DBNull stays DBNull.
                        If colTpl.DefaultValue IsNot System.DBNull.Value Then
                            colSndr_txt.DefaultValue = colTpl.DefaultValue.ToString
                        Else
                            colSndr_txt.DefaultValue = DBNull.Value
                        End If
                    Else
                        colSndr_txt.DefaultValue = DBNull.Value
                    End If

                    If blnWithAllowDBNullCopy Then
                        colSndr_txt.AllowDBNull = colTpl.AllowDBNull
                    Else
                        colSndr_txt.AllowDBNull = True
                    End If

                    If blnWithUniqueCopy Then
                        colSndr_txt.Unique = colTpl.Unique
                    Else
                        colSndr_txt.Unique = False
                    End If

                    tabSndr_txt.Columns.Add(colSndr_txt)
                Next

                If blnWithPrimKeyCopy Then
                    ' The array is sized to the template key. A template without a key yields an
                    ' empty array, which leaves the copy keyless.
                    Dim KeyColList(0 To tabTpl.PrimaryKey.Length - 1) As DataColumn
                    Ordinal = 0

                    For Each colKey As DataColumn In tabTpl.PrimaryKey
                        ' Key columns are matched by name to the new String columns.
                        KeyColList(Ordinal) = tabSndr_txt.Columns(colKey.ColumnName)
                        Ordinal += 1
                    Next

                    tabSndr_txt.PrimaryKey = KeyColList
                End If

            Next

            ' Relations are added only after the table loop, because both ends of a relation must
            ' exist first.
            If blnWithRelationsCopy Then
                For Each DataRel As DataRelation In ds_tpl.Relations
                    With DataRel
                        ' Only the first parent and child column of each relation is passed, so a
                        ' multi-column relation becomes single-column. Update and delete rules
                        ' come from the template's ChildKeyConstraint.
                        clsDataSQLTools.AddRelationToDataSet(ds_sndr_txt,
                                                             .ParentTable.TableName,
                                                             .ParentColumns(0).ColumnName,
                                                             .ChildTable.TableName,
                                                             .ChildColumns(0).ColumnName,
                                                             .ChildKeyConstraint.UpdateRule,
                                                             .ChildKeyConstraint.DeleteRule,
                                                             "",
                                                             True,
                                                             AcceptRejectRule.None,
                                                             True)

                    End With
                Next
            End If

            ' Expressions are assigned last because they may refer to other columns, or through
            ' relations to parent and child tables. These must exist when the expression is set.
            If blnWithExpressionCopy Then
                For Each tabTpl As DataTable In ds_tpl.Tables
                    For Each colTpl As DataColumn In tabTpl.Columns
                        If String.IsNullOrEmpty(colTpl.Expression) Then
                            Continue For
                        Else
                            ds_sndr_txt.Tables(tabTpl.TableName).Columns(colTpl.ColumnName).Expression = colTpl.Expression
                        End If
                    Next
                Next
            End If

            Return ds_sndr_txt

        Catch ex As Exception
            ' On any error the caller gets Nothing after DisplayError.
            DisplayError(ex)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Replaces _ds_sndr_txt_HumanDispl with a copy of dsTpl, structure and rows. Every table that
    ''' has a DTrans context gets the computed column HumanDisplayFldExpression, which
    ''' GetExtHumanDisplayName reads.
    ''' </summary>
    Private Sub CreateHumanDisplDataSetCopy(ByVal dsTpl As DataSet)

        Dim dtHumanDispl_New As DataTable


        Try
            ' Text Only Dataset mit den Feldern, die zum Erstellen des HumanDisplayName benötigt werden
            _ds_sndr_txt_HumanDispl = New DataSet("sndr_txt_HumanDispl")

            _ds_sndr_txt_HumanDispl = dsTpl.Copy

            ' für jede TextTabelle auf Basis des DTrans-Kontextes eine HumanDisplayNameSpalte mit entsprechender Expression anhängen
            For Each dtHumanDispl_New In _ds_sndr_txt_HumanDispl.Tables

                ' The per-table Try reports a failing context or expression and lets the remaining
                ' tables still get their column.
                Try
                    Dim ndContext As XmlNode = Nothing
                    Dim strContextTableName = dtHumanDispl_New.TableName

                    ndContext = GetDTransContextNode(strContextTableName)
                    ' Tables without a context get no column. Lookups in them through
                    ' GetExtHumanDisplayName then end in "$ERROR$".
                    If ndContext Is Nothing Then Continue For

                    Dim colHumanDisplName As New DataColumn("HumanDisplayFldExpression", GetType(String))
                    Dim strExpression As String =
                        GetDTransContextExtValHumanDisplayFldExpression(Integer.Parse(ndContext.SelectSingleNode("ContextID").InnerText))
                    ' The expression is checked against the table's columns and relations when
                    ' assigned, so an invalid one throws here.
                    colHumanDisplName.Expression = strExpression

                    dtHumanDispl_New.Columns.Add(colHumanDisplName)

                Catch ex As Exception
                    DisplayError(ex)
                End Try

            Next ' each HumanDispl-Table in HumanDispl-DS 

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub
#End Region ' DataSet Lade- und Speicher-Operationen

    ''' <summary>
    ''' Returns the computed display text of the row whose key equals strExtID. Rows.Find with one
    ''' value requires a single-column primary key on that table. An unknown table, a missing key or
    ''' a missing column gives "$ERROR$", and an absent row gives strRetIfNotFound.
    ''' </summary>
    Public Function GetExtHumanDisplayName(ByVal strTblName As String, ByVal strExtID As String, Optional ByVal strRetIfNotFound As String = "$notFound$") As String

        Try
            ' Expression wird vom DataSet berechnet, es wird nur das Ergebnis geliefert, alle für das "einfache" Select benötigten Felder  
            ' und die Joins sind mit CreateHumanDisplDataSetCopy im Dataset erzeugt

            Dim drHumanDispl As DataRow = _ds_sndr_txt_HumanDispl.Tables(strTblName).Rows.Find(strExtID)
            If drHumanDispl IsNot Nothing Then
                Dim objExpressionResult = drHumanDispl.Item("HumanDisplayFldExpression")
                ' A DBNull result becomes an empty string. Formatting uses _ci.
                Return Convert.ToString(objExpressionResult, _ci)
            Else
                Return strRetIfNotFound
            End If

        Catch ex As Exception
            Return "$ERROR$"
        End Try

    End Function

    ''' <summary>
    ''' The debugger steps over this method. Example: "ID", "5" and table "Orders" give "Orders.ID="
    ''' followed by the value as CreateSQLWhereForm renders it for DBSysID and the given type.
    ''' Errors return "$ERROR$".
    ''' </summary>
    <DebuggerStepThrough>
    Public Function CreateTblPrimKeyCritStr(ByVal strPrimKeyFldName As String,
                                            ByVal strPrimKeyVal As String,
                                            Optional ByVal strPrimKeyFldDataType As String = "System.Int32",
                                            Optional ByVal strIncludeTblName As String = "") As String
        Try

            Dim tblName As String
            ' An empty or Nothing table name adds no prefix.
            If Not String.IsNullOrEmpty(strIncludeTblName) Then
                tblName = strIncludeTblName & "."
            Else
                tblName = ""
            End If

            Return tblName &
                   strPrimKeyFldName & "=" &
                   clsDataSQLTools.CreateSQLWhereForm(strPrimKeyVal, DBSysID, strPrimKeyFldDataType)

        Catch ex As Exception
            DisplayError(ex)

            Return "$ERROR$"

        End Try
    End Function

    ''' <summary>
    ''' Load Sender (normaly raw Datas without any rederenc constraints and relations)
    ''' </summary>
    ''' <param name="strDSName">Name for the newly loaded Dataset (beeing the ImportSender Dataset and so calld SndrDS)</param>
    Public Function LoadSndrDataSet(Optional ByVal strDSName As String = "sndr_raw") As DataSet

        ' Reads ScrDataXmlFileFullPath in ReadXml's default Auto mode, so the schema comes from
        ' the file or is inferred. The system columns are then removed from each table by the
        ' helper. Nothing is returned on error.
        Dim ds_tstMerge As DataSet = Nothing

        Try

            ds_tstMerge = New DataSet(strDSName)

            ds_tstMerge.ReadXml(ScrDataXmlFileFullPath)

            For Each tabTemp As DataTable In ds_tstMerge.Tables
                clsDataSQLTools.RemoveTblSysColumns(tabTemp, True)
            Next

            Return ds_tstMerge

        Catch ex As Exception
            TeldaRix.clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    Public Sub CreateExpressionColMemoTable()

        ' Only RedundancyFldExpression nodes with non-empty text are selected, so empty entries
        ' produce no memo row.
        Const RedundancyFldExpressionXPath As String = "InsUpdHandling/Tbl/FldList/Fld/RedundancyFldExpression[string-length(text()) > 0]"

        Dim nodes As XmlNodeList

        Try
            ' The memo table is rebuilt on each call, which discards earlier content.
            _dtExpressionColMemo = New DataTable("ExpressionColMemo")
            With _dtExpressionColMemo
                .Columns.Add("TblName", GetType(String))
                .Columns.Add("ColName", GetType(String))
                .Columns.Add("ExprVal", GetType(String))

                ' Keyed on (TblName, ColName), so a second expression for the same pair makes
                ' Rows.Add throw. The outer Catch then stops adding the remaining nodes.
                .PrimaryKey = {.Columns(0), .Columns(1)}
            End With

            nodes = _xmlDocImpDfn.DocumentElement.SelectNodes(RedundancyFldExpressionXPath)

            If nodes.Count > 0 Then
                For Each child As XmlNode In nodes
                    ' Three parent steps lead from RedundancyFldExpression through Fld and FldList
                    ' to Tbl, where TblName is read. FldName is read from Fld.
                    _dtExpressionColMemo.Rows.Add(child.ParentNode.ParentNode.ParentNode.SelectSingleNode("TblName").InnerText,
                                                  child.ParentNode.SelectSingleNode("FldName").InnerText,
                                                  child.InnerText)
                Next
            End If

        Catch ex As Exception
            DisplayError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Each memo row gives table name, column name and expression in columns 0 to 2. Missing tables
    ''' or columns are skipped without counting an error. intCntErr is incremented, never reset, so
    ''' the caller must pass 0 to count only this call. The return value is the number of
    ''' expressions applied.
    ''' </summary>
    Public Function ApplyExpressionColMemoTableToDataSet(ByVal ds As DataSet,
                                                         ByVal dtExpr As DataTable,
                                                         Optional ByRef intCntErr As Integer = 0) As Integer

        Dim tabExprMem As DataTable = Nothing
        Dim colExprMem As DataColumn = Nothing
        Dim cntApplied As Integer = 0

        Try
            For Each rExpr As DataRow In dtExpr.Rows
                Try
                    ' Looking up an unknown name in the table collection yields Nothing, which is
                    ' handled below.
                    tabExprMem = ds.Tables(rExpr(0).ToString)
                    If tabExprMem Is Nothing Then
                        Continue For
                    End If

                    colExprMem = tabExprMem.Columns(rExpr(1).ToString)

                    If colExprMem Is Nothing Then
                        Continue For
                    End If

                    ' The assignment throws for an expression naming an unknown column. That row
                    ' is counted in intCntErr and the loop goes on.
                    colExprMem.Expression = rExpr(2).ToString
                    cntApplied += 1

                Catch ex As Exception
                    intCntErr += 1
                    DisplayError(ex)
                End Try

            Next

            Return cntApplied

        Catch ex As Exception
            DisplayError(ex)
            intCntErr += 1
            ' After an outer error, the count of expressions applied so far is still returned.
            Return cntApplied
        End Try

    End Function
    ''' <summary>
    ''' Copies every column expression of ds into dtExpr, in the same layout. Example: Orders.Total
    ''' with "Qty*Price" gives ("Orders", "Total", "Qty*Price"). Returns -1 on error, and rows
    ''' loaded before it stay in dtExpr.
    ''' </summary>
    Public Function SaveExpressionColMemoTableFromDataSet(ByVal ds As DataSet,
                                                          ByVal dtExpr As DataTable,
                                                          Optional ByVal blnRemoveExprAfterSave As Boolean = False) As Integer

        Dim intCntExprMemo As Integer = 0

        Try
            For Each dtTbl As DataTable In ds.Tables
                For Each colTpl As DataColumn In dtTbl.Columns
                    If Not String.IsNullOrEmpty(colTpl.Expression) Then
                        ' With acceptChanges True, LoadDataRow updates the row with the same key
                        ' when dtExpr has one, as built by CreateExpressionColMemoTable. Otherwise
                        ' it adds a new row.
                        dtExpr.LoadDataRow({dtTbl.TableName, colTpl.ColumnName, colTpl.Expression}, True)
                        If blnRemoveExprAfterSave Then
                            ' Clearing the expression stops the column from being computed.
                            ' ApplyExpressionColMemoTableToDataSet can set it again from the memo.
                            colTpl.Expression = Nothing
                        End If
                        intCntExprMemo += 1
                    End If
                Next
            Next

            Return intCntExprMemo

        Catch ex As Exception
            DisplayError(ex)
            Return -1
        End Try

    End Function
    Public Sub CreateDTransValMissingTable()

        Try

            ' The DTransVal table is read through cnn_rcvr, and its system columns are stripped
            ' before the local settings below.
            _dtDTransValMissing = clsDataSQLTools.GetDataTable(cnn_rcvr, "DTransVal", , , , , , , True, True, True)
            clsDataSQLTools.RemoveTblSysColumns(_dtDTransValMissing, True)

            Dim DTValIDCol As DataColumn = _dtDTransValMissing.Columns("DTValID")

            With DTValIDCol
                ' A seed and step of -1 number new rows -1, -2, -3 and so on, apart from positive
                ' key values. ReadOnly is set to False so the column can be written.
                .AutoIncrement = True
                .AutoIncrementSeed = -1
                .AutoIncrementStep = -1
                .ReadOnly = False
            End With

            ' A unique constraint, not a primary key, on the five columns. Adding a second row
            ' with the same five values throws a ConstraintException, so each combination is held
            ' once.
            _dtDTransValMissing.Constraints.Add(
                "DuplProtect",
                {_dtDTransValMissing.Columns("ExtApplID"),
                 _dtDTransValMissing.Columns("ExtSysID"),
                  _dtDTransValMissing.Columns("ContextID"),
                   _dtDTransValMissing.Columns("ExtID"),
                    _dtDTransValMissing.Columns("IntID")},
                False)

            ' InsDate gets no default and stays DBNull unless it is set.
            _dtDTransValMissing.Columns("InsDate").DefaultValue = DBNull.Value

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Recreates _dtMissingColNameList with ID numbered 1, 2, 3 and so on. There is no key or
    ''' unique constraint, so the same TblName and ColName pair may appear more than once.
    ''' </summary>
    Private Sub CreateColumnNameMissingTable()

        Try
            _dtMissingColNameList = New DataTable("MissingColNameList")
            With _dtMissingColNameList
                Dim col As DataColumn = .Columns.Add("ID", GetType(Integer))
                col.AutoIncrement = True
                col.AutoIncrementSeed = 1
                col.AutoIncrementStep = 1

                col = .Columns.Add("TblName", GetType(String))

                col = .Columns.Add("ColName", GetType(String))
            End With

        Catch ex As Exception
            DisplayError(ex)
        End Try

    End Sub

End Class
