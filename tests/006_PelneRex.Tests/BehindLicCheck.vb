Imports System.Reflection
Imports System.Xml

''' <summary>
''' The import and export are licensed (CheckLic with ValdeLin) and no licence exists here, so the
''' tests run the steps that InitImport and RunExport take after their licence check. Private
''' fields that those steps set are set by reflection.
''' </summary>
Friend Module BehindLicCheck

    ''' <summary>
    ''' Reaches non-public instance members only; shared members are not found with these flags.
    ''' </summary>
    Private Const conFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    Private Sub SetField(obj As Object, strName As String, value As Object)
        ' GetField gives Nothing for an unknown name, so a misspelt or renamed field fails here
        ' with a null reference.
        obj.GetType.GetField(strName, conFlags).SetValue(obj, value)
    End Sub

    Private Function CallPrivate(obj As Object, strName As String) As Object
        ' Calls a private method without parameters; an exception thrown inside it arrives wrapped
        ' in a TargetInvocationException.
        Return obj.GetType.GetMethod(strName, conFlags).Invoke(obj, Nothing)
    End Function

    ''' <summary>The steps of clsDataImport.InitImport after CheckLic, on an open-able cnn_rcvr.</summary>
    Public Sub InitImport(imp As Global.PelneRex.clsDataImport)
        ' The steps depend on each other in this order. The sender's MgmtInfo table gives the
        ' system ID, which gives the application ID and, together with the theme, the path of the
        ' import definition. That definition is loaded before the processing order and the context
        ' settings are read from it.
        imp.ds_sndr_raw = imp.LoadSndrDataSet("sndr_raw")
        Dim dtMgmtInfo As DataTable = imp.ds_sndr_raw.Tables("MgmtInfo")
        SetField(imp, "_dtMgmtInfo", dtMgmtInfo)
        ' Only the first MgmtInfo row is read; an empty table throws here.
        imp.ExtSysID = CInt(dtMgmtInfo.Rows(0)("SenderExtSysID"))
        SetField(imp, "_ExtApplID", Global.PelneRex.clsDTrans.GetExtApplID_FromExtSysID(imp.cnn_rcvr, imp.ExtSysID))
        SetField(imp, "_ImportTheme", CStr(dtMgmtInfo.Rows(0)("Theme")))
        imp.ImpDfnXMLFileFullPath = Global.PelneRex.clsDTrans.GetImpDfnFilePathOnExtSysID(imp.cnn_rcvr, imp.ExtSysID, imp.ImportTheme)
        imp.xmlDocImpDfn = imp.LoadImpDfn()
        imp.DataTablesProcOrder = CStr(imp.GetDataTablesProcOrder())
        imp.DataTablesProcOrderList = TeldaRix.clsString.ValueListStringToList(imp.DataTablesProcOrder, ";")
        imp.DBNullKeyString = "$NULL$"
        imp.TranslateNullStr2DBNull = True
        imp.DTransValMissingRetKeyStr = "$NotFound$"
        imp.DTransValMissingFldValInitKeyStr = "!DTransValMissing!"
        ' The XPath is relative to the document element; without that node, the field is set to
        ' Nothing.
        SetField(imp, "_nDTransContextSettings", imp.xmlDocImpDfn.DocumentElement.SelectSingleNode("InsUpdHandling/DTransContextSettings"))
        imp.CreateDTransValMissingTable()
        ' Translation starts with an empty list of contexts.
        SetField(imp, "_TranslatedDTransContextIDList", New List(Of PelneRexEnums.clsDTrans.DTransContextEnum))
        imp.CreateExpressionColMemoTable()
        CallPrivate(imp, "CreateColumnNameMissingTable")
    End Sub

    ''' <summary>The loop of clsDataExport.RunExport after CheckLic.</summary>
    Public Function RunExport(exp As Global.PelneRex.clsDataExport, Optional strDataSetName As String = "IXLAROExport") As List(Of DataSet)
        Dim lst As New List(Of DataSet)
        ' Each Export node whose Active is 1 or whose IsActive is "true" runs into its own
        ' DataSet, in document order.
        For Each xnExp As XmlNode In exp.ExpDfnXmlDoc.DocumentElement.SelectNodes("Export[Active=1 or IsActive='true']")
            ' A missing SrcDB/DBSysID node fails here with a null reference; non-numeric text
            ' makes Integer.Parse throw.
            Dim intDBSysID As TeldaRix.clsDataSQLTools.DBSysEnum = Integer.Parse(xnExp.SelectSingleNode("SrcDB/DBSysID").InnerText)
            SetField(exp, "_ExpNode", xnExp)
            SetField(exp, "_DBSysID", intDBSysID)
            SetField(exp, "_DBNameOrPath", xnExp.SelectSingleNode("SrcDB/DBNameOrPath").InnerText)
            ' Each export gets its own connection, built from the database path alone.
            SetField(exp, "_cnnExpDB", TeldaRix.clsDataSQLTools.CreateCnn(intDBSysID, "", xnExp.SelectSingleNode("SrcDB/DBNameOrPath").InnerText, "", ""))
            SetField(exp, "_DBNullValueKeyString", CallPrivate(exp, "GetDBNullValueKeyString"))
            CallPrivate(exp, "LoadGlobalFldRemoveList")
            ' The invariant culture keeps the DataSet's number and date formatting independent of
            ' the machine.
            Dim ds As New DataSet(strDataSetName) With {.Locale = Globalization.CultureInfo.InvariantCulture}
            ' _ds_ret has to be set before CreateExportDataSet is called, and that same DataSet is
            ' added to the result.
            SetField(exp, "_ds_ret", ds)
            CallPrivate(exp, "CreateExportDataSet")
            lst.Add(ds)
        Next
        Return lst
    End Function

End Module
