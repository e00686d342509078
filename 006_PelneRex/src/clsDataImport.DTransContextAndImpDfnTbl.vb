' Answers lookups against two XML sources: the DTrans context settings held in
' _nDTransContextSettings, and an import definition (ImpDfn) whose InsUpdHandling/Tbl entries
' describe each table, its key, its child relations and its per-field insert/update rules.
' LoadImpDfn reads the definition from ImpDfnXMLFileFullPath. CreateEmptyDataSetOnImpDfn turns it
' into an empty DataSet in a fixed order: it builds the tables, then the relations through
' CreateDataSetRelationsOnImpDfn, then the redundancy expressions. Most methods catch their own
' exceptions, report them through clsErrHandler.DisplayError and return a marker value (Nothing,
' "", "$ERROR$", 0 or True), so callers must test for these markers rather than rely on
' exceptions.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Xml
Imports TeldaRix
Imports TeldaRix.clsEnums
Imports TeldaRix.clsXML
Imports TeldaRix.clsDataSQLTools
Imports TeldaRix.clsDesktopTools
Imports TeldaRix.clsErrHandler
Imports PelneRexEnums
Imports PelneRexEnums.clsDTrans

Partial Public Class clsDataImport

#Region " Private Variable Declarations"

#End Region

#Region " Public Methods and Properties"

#Region " DTransContext-Based methods"

    ''' <summary>
    ''' Returns the LookupTblName for the provided DTransContextID
    ''' </summary>
    ''' <param name="intDTransContextID">DTrans context ID</param>
    <DebuggerStepThrough()>
    Public Function GetDTransContextLookupTblName(ByVal intDTransContextID As DTransContextEnum) As String

        ' Starts empty so that a missing context node returns ""; an exception returns Nothing
        ' instead, which lets callers tell an absent context apart from a failure.
        Dim strReturn As String = ""

        Try

            Dim nContext As XmlElement = GetDTransContextNode(intDTransContextID)
            If Not nContext Is Nothing Then
                ' Reads the LookupTblName child of the context node as a string through the shared
                ' clsXML reader.
                strReturn = clsXML.GetChildElementInnerTextValue(nContext, "LookupTblName", TypeCode.String, Nothing, "", "", "$NULL$", False, Nothing, "$ERROR$")
            Else
                strReturn = ""
            End If

            Return strReturn

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the LookupTblPrimKeyFldName for the provided DTransContextID
    ''' </summary>
    ''' <param name="intDTransContextID">DTransContextID</param>
    <DebuggerStepThrough()>
    Public Function GetDTransContextLookupTblPrimKeyFldName(ByVal intDTransContextID As DTransContextEnum) As String

        ' Same pattern as the table-name lookup: "" when the context node is missing and Nothing
        ' on an exception.
        Dim strReturn As String = ""

        Try

            Dim nContext As XmlElement = GetDTransContextNode(intDTransContextID)
            If Not nContext Is Nothing Then
                strReturn = clsXML.GetChildElementInnerTextValue(nContext, "LookupTblPrimKeyFldName", TypeCode.String, Nothing, "", "", "$NULL$", False, Nothing, "$ERROR$")
            Else
                strReturn = ""
            End If

            Return strReturn

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the ShowInMissingDTransValDlg for the provided DTransContextID
    ''' </summary>
    ''' <param name="intDTransContextID">DTransContextID</param>
    <DebuggerStepThrough()>
    Public Function GetDTransContextShowInMissingDTransValDlg(ByVal intDTransContextID As DTransContextEnum) As Boolean

        ' Defaults to True, so a missing context node and any exception both give True.
        Dim blnReturn As Boolean = True

        Try

            Dim nContext As XmlElement = GetDTransContextNode(intDTransContextID)
            If Not nContext Is Nothing Then
                ' The reader's result is assigned to a Boolean by implicit conversion.
                blnReturn = clsXML.GetChildElementInnerTextValue(nContext, "ShowInMissingDTransValDlg", TypeCode.Boolean, Nothing, True, "", "$NULL$", False, Nothing, "$ERROR$")
            Else
                blnReturn = True
            End If

            Return blnReturn

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Finds the context whose LookupTblName equals strTblName and reads its ContextID as Int32.
    ''' The name is placed inside single quotes in the XPath, so a name containing an apostrophe
    ''' breaks the expression. Exceptions are not displayed here: Return Nothing in a function typed
    ''' as an enum yields 0.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Function GetDTransContextIDByTblName(ByVal strTblName As String) As DTransContextEnum

        Try

            Return clsXML.GetChildElementInnerTextValue(Me._nDTransContextSettings, "Context[LookupTblName='" & strTblName & "']/ContextID", TypeCode.Int32, Nothing, 0, 0, "$NULL$", False, Nothing, "$ERROR$")

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

#Region " Data methods"

    ''' <summary>
    ''' Builds an empty DataSet named strDSName (default "sndr_trans") with one DataTable for each
    ''' Tbl entry in the definition. Relations are returned through the ByRef list when
    ''' blnWithRelations is set; otherwise the list is set to Nothing. On any exception the error is
    ''' displayed and Nothing is returned.
    ''' </summary>
    Public Function CreateEmptyDataSetOnImpDfn(ByVal cnn As DbConnection, ByVal xmlDocImpDfn As XmlDocument, Optional ByVal blnWithRelations As Boolean = True, Optional ByVal strDSName As String = "sndr_trans", Optional ByVal blnSetAutoIncrFldsToNegValues As Boolean = True, Optional ByVal blnSetRedundancyExpression As Boolean = True, Optional ByRef ret_RelationListCreated As List(Of DataRelation) = Nothing) As DataSet

        Dim strTblName As String = ""
        Dim nTbl As XmlNode
        Dim dt As DataTable = Nothing
        Dim ds As System.Data.DataSet

        Try

            ds = New DataSet(strDSName)

            ' Tbl nodes are processed in document order, and each table is fetched with ds passed
            ' in, so later steps can find it in ds.Tables by name.
            For Each nTbl In xmlDocImpDfn.DocumentElement.SelectNodes("InsUpdHandling/Tbl")

                strTblName = GetTblTblName(nTbl)
                Debug.Print(strTblName)

                dt = GetDataTable(cnn, strTblName, , , strTblName, ds, , , True, True, True)
                RemoveTblSysColumns(dt)

                ' Only auto-increment columns that belong to the primary key are changed. With a
                ' seed of -1 and a step of -1, new rows get keys -1, -2, -3 and so on, which
                ' cannot clash with positive keys already in the database. Clearing ReadOnly lets
                ' these temporary keys be overwritten later.
                If blnSetAutoIncrFldsToNegValues = True Then
                    For Each dcol As DataColumn In dt.Columns
                        If dcol.AutoIncrement = True AndAlso Array.IndexOf(dt.PrimaryKey, dcol) >= 0 Then
                            dcol.AutoIncrementSeed = -1
                            dcol.AutoIncrementStep = -1
                            dcol.ReadOnly = False
                        End If
                    Next
                End If

            Next

            ' Relations are added only after the loop, because a relation needs both its parent
            ' and child tables to exist in ds.
            If blnWithRelations = True Then
                ret_RelationListCreated = Me.CreateDataSetRelationsOnImpDfn(ds, xmlDocImpDfn)
            Else
                ret_RelationListCreated = Nothing
            End If

            ' Each table is matched back to its definition node by TableName before its redundancy
            ' expressions are set, so this step also runs after all tables exist.
            If blnSetRedundancyExpression = True Then
                For Each dt In ds.Tables
                    strTblName = dt.TableName
                    Dim nTblImpDfn As XmlNode = GetTblNode(xmlDocImpDfn, strTblName)
                    SetTblRedundancyExpressionsOnImpDfn(nTblImpDfn, dt)
                Next
            End If

            Return ds

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one DataRelation for each Rel entry of each table in ds. The parent column is the
    ''' table's PrimKeyFldName and the child column is ChildFldName on ChildTblName. The optional
    ''' rules default to CType(-1, Rule), which means "read RelRuleOnUpd/RelRuleOnDel from the XML".
    ''' Any value of 0 or more overrides the XML for every relation; for example, passing Rule.None
    ''' (0) turns off cascading everywhere.
    ''' </summary>
    Public Function CreateDataSetRelationsOnImpDfn(ByVal ds As DataSet, ByVal xmlDocImpDfn As XmlDocument, Optional ByVal intForceThisUpdateRule As Rule = CType(-1, Rule), Optional ByVal intForceThisDeleteRule As Rule = CType(-1, Rule)) As List(Of DataRelation)

        Dim nTbl As XmlNode = Nothing
        Dim nRels As XmlNode = Nothing
        Dim nRel As XmlNode = Nothing
        Dim strTblName As String = ""
        Dim strTblPK As String = ""
        Dim strChildTblName As String = ""
        Dim strChildFkFldName As String = ""
        Dim intUpdateRule As Rule
        Dim intDeleteRule As Rule
        Dim rel As DataRelation = Nothing
        Dim dt As DataTable = Nothing
        Dim dsRels As New List(Of DataRelation)

        Try

            For Each dt In ds.Tables
                strTblName = dt.TableName
                nTbl = GetTblNode(xmlDocImpDfn, strTblName)
                ' Tables in ds that have no Tbl entry in the definition get no relations.
                If Not nTbl Is Nothing Then
                    nRels = Me.GetTblChildTblRelationsNode(nTbl)
                    ' A relations node with no children is skipped before the primary key name is
                    ' read.
                    If nRels.ChildNodes.Count > 0 Then
                        strTblPK = Me.GetTblPrimKeyFldName(nTbl)
                        For Each nRel In nRels.SelectNodes("Rel")
                            strChildTblName = nRel.SelectSingleNode("ChildTblName").InnerText.Trim
                            strChildFkFldName = nRel.SelectSingleNode("ChildFldName").InnerText.Trim

                            If intForceThisUpdateRule < 0 Then
                                ' Integer.Parse throws on missing or non-numeric text, and the
                                ' catch then returns Nothing for the whole call. Relations already
                                ' added stay in ds even though the list is lost.
                                intUpdateRule = CType(Integer.Parse(nRel.SelectSingleNode("RelRuleOnUpd").InnerText), Rule)
                            Else
                                intUpdateRule = intForceThisUpdateRule
                            End If

                            If intForceThisDeleteRule < 0 Then
                                intDeleteRule = CType(Integer.Parse(nRel.SelectSingleNode("RelRuleOnDel").InnerText), Rule)
                            Else
                                intDeleteRule = intForceThisDeleteRule
                            End If

                            ' A Rel whose child table is not in ds is skipped without a message,
                            ' so a DataSet holding only some of the defined tables still gets the
                            ' relations that fit.
                            If TableExistsInDataSet(ds, strChildTblName) = True Then
                                rel = clsDataSQLTools.AddRelationToDataSet(ds, strTblName, strTblPK, strChildTblName, strChildFkFldName, intUpdateRule, intDeleteRule)
                                dsRels.Add(item:=rel)
                            End If
                        Next
                    End If
                End If
            Next

            Return dsRels

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Collects the names of the Tbl entries whose TblType equals the enum's numeric value.
    ''' ToString("D") gives the plain integer, so value 2 produces the predicate Tbl[TblType=2],
    ''' which is a numeric XPath comparison. There is no Try block, so exceptions reach the caller.
    ''' </summary>
    Private Function GetTblNameList(ByVal intTblTypeID As TblTypeEnum) As List(Of String)

        Dim aryTblNames As New List(Of String)
        Dim strTblName As String
        Dim nTbl As XmlElement = Nothing

        For Each nTbl In Me._xmlDocImpDfn.DocumentElement.SelectNodes("InsUpdHandling/Tbl[TblType=" & intTblTypeID.ToString("D") & "]")
            strTblName = GetTblTblName(nTbl)
            aryTblNames.Add(strTblName)
        Next

        Return aryTblNames

    End Function

#End Region

#Region " ImpDfn-File-related methods"

    ''' <summary>
    ''' Loads the definition from ImpDfnXMLFileFullPath. A missing file or malformed XML returns
    ''' Nothing without displaying an error, so the caller must check the result.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Function LoadImpDfn() As XmlDocument

        Dim xmlDocImpDfn As New XmlDocument

        Try

            xmlDocImpDfn.Load(Me.ImpDfnXMLFileFullPath)

            Return xmlDocImpDfn

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the trimmed DataTablesProcOrder text. If the node is missing, the InnerText access
    ''' throws, the error is displayed, and "" is returned.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Function GetDataTablesProcOrder() As Object

        Try

            Return Me.xmlDocImpDfn.DocumentElement.SelectSingleNode("InsUpdHandling/DataTablesProcOrder").InnerText.Trim

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return ""
        End Try

    End Function

#End Region

#Region " Impotr Layout Disposition (ImpDfn)-Dependent methods"

    ''' <summary>
    ''' Finds the Tbl entry whose TblName equals strTblName exactly, case included. XPath compares
    ''' the untrimmed element text, whereas GetTblTblName trims it, so padded names returned by
    ''' GetTblTblName will not match here. No match returns Nothing.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Function GetTblNode(ByVal xmlDocParam As XmlDocument, ByVal strTblName As String) As XmlNode

        Try

            Return xmlDocParam.DocumentElement.SelectSingleNode("InsUpdHandling/Tbl[TblName='" & strTblName & "']")

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the Table Name (error->$ERROR$)
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    <DebuggerStepThrough()> _
    Public Function GetTblTblName(ByVal nTblParam As XmlNode) As String

        Try

            ' A missing TblName makes SelectSingleNode return Nothing, so the InnerText access
            ' throws and "$ERROR$" is returned after the error is displayed. The key-name and
            ' key-type readers below follow the same rule.
            Return nTblParam.SelectSingleNode("TblName").InnerText.Trim

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return "$ERROR$"
        End Try

    End Function
    ''' <summary>
    ''' Returns the Primary Key Field (error->$ERROR$)
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    <DebuggerStepThrough()> _
    Public Function GetTblPrimKeyFldName(ByVal nTblParam As XmlNode) As String

        Try

            Return nTblParam.SelectSingleNode("PrimKeyFldName").InnerText.Trim

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return "$ERROR$"
        End Try

    End Function
    ''' <summary>
    ''' Returns the XMLString of field names used to find if a record already exists in db 
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    <DebuggerStepThrough()> _
    Public Function GetTblFindDbExistRecBy(ByVal nTblParam As XmlNode) As String

        Try

            ' Unlike the other readers, FindDbExistRecBy is optional: its absence gives
            ' String.Empty, which callers can tell apart from "$ERROR$".
            Dim nStrRecBy As XmlNode = nTblParam.SelectSingleNode("Ins/FindDbExistRecBy")

            If nStrRecBy Is Nothing Then
                Return String.Empty
            Else
                Return nStrRecBy.InnerText.Trim
            End If

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return "$ERROR$"
        End Try

    End Function
    ''' <summary>
    ''' Returns the Primary Key Field Data Type (error->$ERROR$)
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    <DebuggerStepThrough()> _
    Public Function GetTblPrimKeyFldDataType(ByVal nTblParam As XmlNode) As String

        Try

            Return nTblParam.SelectSingleNode("PrimKeyFldDataType").InnerText.Trim

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return "$ERROR$"
        End Try

    End Function
    ''' <summary>
    ''' Returns the Table Primary Key DTransContextID (error->0)
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    <DebuggerStepThrough()> _
    Public Function GetTblPrimKeyFldDTransContextID(ByVal nTblParam As XmlNode) As Integer

        Try

            ' A missing or non-numeric value throws inside Integer.Parse and ends as 0 after the
            ' error is shown.
            Return Integer.Parse(nTblParam.SelectSingleNode("PrimKeyFldDTransContextID").InnerText)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Returns the Table's GenMode (enum PrimkeyFldValueGenModeEnum) (error->0)
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    <DebuggerStepThrough()> _
    Public Function GetTblPrimKeyFldValueGenMode(ByVal nTblParam As XmlNode) As Integer

        Try

            ' Same parse-or-0 rule as the context ID above.
            Return Integer.Parse(nTblParam.SelectSingleNode("PrimKeyFldValueGenMode").InnerText)

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Returns a List of Table's Fields with DTransContextID>0
    ''' </summary>
    ''' <param name="nTblParam">The table's definition node</param>
    ''' <returns>List of Table's Fields with DTransContextID>0</returns>
    <DebuggerStepThrough()> _
    Public Function GetTblDTransContextFldList(ByVal nTblParam As XmlNode) As XmlNodeList

        Try
            ' In the XPath predicate, a Fld with no DTransContextID or with non-numeric text
            ' compares as false (NaN > 0), so such fields are excluded.
            Return nTblParam.SelectNodes("FldList/Fld[DTransContextID>0]")
        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns whether insert/update is allowed on the table or on the given field
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    ''' <param name="strOnFldName">The FieldName (table level if omitted)</param>
    ''' <param name="OnInsOrUpd">The OnInsert/Update flag</param>
    ''' <returns>True/False</returns>
    <DebuggerStepThrough()> _
    Public Function GetInsUpdAllowed(ByVal nTblParam As XmlNode, _
                                     ByVal OnInsOrUpd As DataActionEnum, _
                                     Optional ByVal strOnFldName As String = "") As Boolean

        Dim blnReturn As Boolean = False
        Dim nImp As XmlNode = Nothing

        Try

            'Check Master-Level Imp/UpdAllowed
            If strOnFldName.Length = 0 Then

                Select Case OnInsOrUpd
                    Case DataActionEnum.InsEmpty
                        nImp = nTblParam.SelectSingleNode("Ins/Allowed")

                    Case DataActionEnum.UpdWithKey
                        nImp = nTblParam.SelectSingleNode("Upd/Allowed")

                End Select

                If Not nImp Is Nothing Then
                    ' The trimmed text is converted to Boolean implicitly. "True" or "False"
                    ' convert directly, while text that cannot convert throws and ends in the
                    ' catch, which returns False.
                    blnReturn = nImp.InnerText.Trim
                Else
                    blnReturn = False
                End If

                Return blnReturn

            End If

            Select Case OnInsOrUpd

                Case DataActionEnum.InsEmpty
                    ' Field-level check: reads the field's Ins or Upd DataMode instead of an
                    ' Allowed flag.
                    nImp = nTblParam.SelectSingleNode("FldList/Fld[FldName='" & strOnFldName & "']/Ins/DataMode")

                Case DataActionEnum.UpdWithKey
                    nImp = nTblParam.SelectSingleNode("FldList/Fld[FldName='" & strOnFldName & "']/Upd/DataMode")

            End Select

            If Not nImp Is Nothing Then

                ' DBDefaultValOnIns and PreserveExistValOnUpd both mean the field is not written,
                ' and either one gives False whichever action was asked. Every other mode,
                ' including unknown numbers, gives True. Non-numeric text throws and returns
                ' False.
                Dim intImpMode As FldDataModeEnum = Integer.Parse(nImp.InnerText.Trim)

                Select Case intImpMode
                    Case FldDataModeEnum.DBDefaultValOnIns, FldDataModeEnum.PreserveExistValOnUpd
                        blnReturn = False

                    Case Else
                        blnReturn = True

                End Select

            Else
                blnReturn = False
            End If

            Return blnReturn

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns the New/Exist Data Rule of the table or of the given field (error->$ERROR$)
    ''' </summary>
    ''' <param name="nTblParam">The XmlNode of the Table Definition</param>
    ''' <param name="OnInsOrUpd">The OnInsert/Update flag</param>
    ''' <param name="OnNewOrExistData">The New/Exist data flag</param>
    ''' <param name="strOnFldName">The FieldName (table level if omitted)</param>
    <DebuggerStepThrough()> _
    Public Function GetDataRule(ByVal nTblParam As XmlNode, _
                                ByVal OnInsOrUpd As DataActionEnum, _
                                ByVal OnNewOrExistData As DataRuleEnum, _
                                Optional ByVal strOnFldName As String = "") As String

        ' A missing rule node gives "", while an exception gives "$ERROR$".
        Dim strReturn As String = ""
        Dim nRule As XmlNode = Nothing

        Try

            If strOnFldName.Length = 0 Then

                Select Case OnInsOrUpd
                    Case DataActionEnum.InsEmpty
                        Select Case OnNewOrExistData
                            Case DataRuleEnum.NewDataRule
                                nRule = nTblParam.SelectSingleNode("Ins/NewDataRule")
                            Case DataRuleEnum.ExistDataRule
                                nRule = nTblParam.SelectSingleNode("Ins/ExistDataRule")
                        End Select

                    Case DataActionEnum.UpdWithKey
                        Select Case OnNewOrExistData
                            Case DataRuleEnum.NewDataRule
                                nRule = nTblParam.SelectSingleNode("Upd/NewDataRule")
                            Case DataRuleEnum.ExistDataRule
                                nRule = nTblParam.SelectSingleNode("Upd/ExistDataRule")
                        End Select

                End Select

            Else

                ' Field-level path. For example, InsEmpty with ExistDataRule and field Amount
                ' selects FldList/Fld[FldName='Amount']/Ins/ExistDataRule.
                Select Case OnInsOrUpd
                    Case DataActionEnum.InsEmpty
                        Select Case OnNewOrExistData
                            Case DataRuleEnum.NewDataRule
                                nRule = nTblParam.SelectSingleNode("FldList/Fld[FldName='" & strOnFldName & "']/Ins/NewDataRule")
                            Case DataRuleEnum.ExistDataRule
                                nRule = nTblParam.SelectSingleNode("FldList/Fld[FldName='" & strOnFldName & "']/Ins/ExistDataRule")
                        End Select

                    Case DataActionEnum.UpdWithKey
                        Select Case OnNewOrExistData
                            Case DataRuleEnum.NewDataRule
                                nRule = nTblParam.SelectSingleNode("FldList/Fld[FldName='" & strOnFldName & "']/Upd/NewDataRule")
                            Case DataRuleEnum.ExistDataRule
                                nRule = nTblParam.SelectSingleNode("FldList/Fld[FldName='" & strOnFldName & "']/Upd/ExistDataRule")
                        End Select

                End Select

            End If

            ' Action or rule values outside the handled cases leave nRule as Nothing, so they
            ' return "" rather than an error.
            If Not nRule Is Nothing Then
                strReturn = nRule.InnerText.Trim
            Else
                strReturn = ""
            End If

            Return strReturn

        Catch ex As Exception
            clsErrHandler.DisplayError(ex)
            Return "$ERROR$"
        End Try

    End Function
#End Region

#End Region

End Class
