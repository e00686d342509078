' Reads table and field settings from an import-definition XML, in which each table node holds a
' FldList of Fld elements carrying a name, data type and per-action (Ins/Upd/Del) DataMode
' settings, optionally nested under IfDBNull. The lookup functions take a table or field node, run
' an XPath query and catch every exception, reporting it through clsErrHandler.DisplayError and
' returning a sentinel ("$ERROR$", Nothing or -1) instead of throwing.
' SetTblRedundancyExpressionsOnImpDfn chains GetTblFldNodes, GetTblFldNodeValue and
' GetTblFldFldName to turn field settings into DataTable column expressions. The enums at the end
' give the numeric codes stored in the XML and used by the import.
Option Explicit On

Imports System.Xml
Imports TeldaRix

Partial Public Class clsDataImport

  ' *** aufgeteilt:
#Region "TblFldList"

  <DebuggerStepThrough()>
  Public Function GetTblFldListMotherNode(ByVal nTblParam As XmlNode) As XmlNode

    Try
      ' Returns Nothing when the table node has no FldList child.
      Return nTblParam.SelectSingleNode("FldList")
    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return Nothing
    End Try

  End Function

  <DebuggerStepThrough()>
  Public Function GetTblFldNodes(ByVal nTblParam As XmlNode) As XmlNodeList

    Try
      Return nTblParam.SelectNodes("FldList/Fld")
    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return Nothing
    End Try

  End Function

  <DebuggerStepThrough()>
  Public Function GetTblFldNode(ByVal nTblParam As XmlNode, ByVal strFldName As String) As XmlNode

    Try
      ' Matches the first Fld whose FldName child text equals strFldName exactly, with no
      ' trimming, so Nothing comes back when no field matches.
      Return nTblParam.SelectSingleNode("FldList/Fld[FldName='" & strFldName & "']")
    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return Nothing
    End Try

  End Function

  <DebuggerStepThrough()>
  Public Function GetTblFldFldName(ByVal nFldParam As XmlNode) As String

    Try
      ' A missing FldName child makes InnerText throw a NullReferenceException, which is caught
      ' and turned into "$ERROR$".
      Return nFldParam.SelectSingleNode("FldName").InnerText.Trim
    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return "$ERROR$"
    End Try

  End Function

  <DebuggerStepThrough()>
  Public Function GetTblFldDataType(ByVal nFldParam As XmlNode) As String

    Try
      Return nFldParam.SelectSingleNode("DataType").InnerText.Trim
    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return "$ERROR$"
    End Try

  End Function

  <DebuggerStepThrough()>
  Public Function GetTblFldNodeValue(
        ByVal nFldNode As XmlNode, ByVal strXPath2Value As String, Optional ByVal strRetIfStringEmpty As String = "",
        Optional ByVal strRetIfNotDefined As String = Nothing, Optional ByVal blnDoValueTrim As Boolean = False) As String

    Dim nValue As XmlNode = Nothing
    Dim strValue As String = Nothing

    ' Tells a missing node apart from an empty one: a missing node yields strRetIfNotDefined
    ' (default Nothing), while existing but empty text yields strRetIfStringEmpty (default "").
    Try
      If Not nFldNode Is Nothing Then
        nValue = nFldNode.SelectSingleNode(strXPath2Value)
        If Not nValue Is Nothing Then
          strValue = nValue.InnerText
          ' Trimming happens before the length test, so "  " becomes strRetIfStringEmpty only when
          ' blnDoValueTrim is True and is otherwise returned as is.
          If blnDoValueTrim Then strValue = strValue.Trim
          If strValue.Length = 0 Then strValue = strRetIfStringEmpty
        Else
          strValue = strRetIfNotDefined
        End If
      Else
        strValue = strRetIfNotDefined
      End If

      Return strValue

    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return Nothing
    End Try

  End Function

  <DebuggerStepThrough()>
  Public Function GetTblFldDataMode(ByVal nFld As XmlNode, ByVal OnInsOrUpd As clsDataSQLTools.DataActionEnum, ByVal blnGetForIfDBNull As Boolean, Optional ByVal intRetIfStringEmpty As FldDataModeEnum = FldDataModeEnum.NotDefined, Optional ByVal intRetIfNotDefined As FldDataModeEnum = FldDataModeEnum.NotDefined) As FldDataModeEnum

    Dim strValue As String = Nothing
    Dim nValue As XmlNode = Nothing
    Dim intValue As FldDataModeEnum = Nothing
    Dim strIfDBNull As String = ""

    Try

      If Not nFld Is Nothing Then
        ' Builds paths such as "Upd/IfDBNull/DataMode" when blnGetForIfDBNull is True and the
        ' action is Upd, or "Ins/DataMode" when it is False and the action is Ins.
        If blnGetForIfDBNull Then strIfDBNull = "IfDBNull/" Else strIfDBNull = ""

        Select Case OnInsOrUpd
          Case clsDataSQLTools.DataActionEnum.Ins
            nValue = nFld.SelectSingleNode("Ins/" & strIfDBNull & "DataMode")
          Case clsDataSQLTools.DataActionEnum.Upd
            nValue = nFld.SelectSingleNode("Upd/" & strIfDBNull & "DataMode")
          Case clsDataSQLTools.DataActionEnum.Del
            nValue = nFld.SelectSingleNode("Del/" & strIfDBNull & "DataMode")
          Case Else
            nValue = Nothing
        End Select

        If Not nValue Is Nothing Then
          strValue = nValue.InnerText.Trim
          If strValue.Length = 0 Then
            intValue = intRetIfStringEmpty
          Else
            ' The parsed number is cast without range checking, so "3" gives DTransVal and an
            ' undefined code such as 7 passes through as 7; non-numeric text throws and ends in
            ' the catch.
            intValue = CType(Int32.Parse(strValue), FldDataModeEnum)
          End If
        Else
          intValue = intRetIfNotDefined
        End If
      Else
        intValue = intRetIfNotDefined
      End If

      Return intValue

    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      ' Nothing converts to 0 for this enum, so any error is reported as NotDefined.
      Return Nothing
    End Try

  End Function

  Public Function GetTblFldDataModeValue(
        ByVal nFld As XmlNode, ByVal OnInsOrUpd As clsDataSQLTools.DataActionEnum, ByVal blnGetForIfDBNull As Boolean, Optional ByVal strRetIfStringEmpty As String = "",
        Optional ByVal strRetIfNotDefined As String = Nothing, Optional ByVal blnDoValueTrim As Boolean = False) As String

    Dim nValue As XmlNode = Nothing
    Dim strValue As String = Nothing
    Dim strIfDBNull As String = ""

    Try
      ' Unlike GetTblFldDataMode, a Nothing nFld is not checked first; the resulting exception is
      ' caught and "$ERROR$" is returned.
      If blnGetForIfDBNull Then strIfDBNull = "IfDBNull/" Else strIfDBNull = ""

      Select Case OnInsOrUpd
        Case clsDataSQLTools.DataActionEnum.Ins
          nValue = nFld.SelectSingleNode("Ins/" & strIfDBNull & "DataModeVal")
        Case clsDataSQLTools.DataActionEnum.Upd
          nValue = nFld.SelectSingleNode("Upd/" & strIfDBNull & "DataModeVal")
        ' Only Ins and Upd carry a DataModeVal here; Del and any other action return "$ERROR$".
        Case Else
          Return "$ERROR$"
      End Select

      If Not nValue Is Nothing Then
        strValue = nValue.InnerText
        If blnDoValueTrim Then strValue = strValue.Trim
        If strValue.Length = 0 Then strValue = strRetIfStringEmpty
      Else
        strValue = strRetIfNotDefined
      End If

      Return strValue

    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return "$ERROR$"
    End Try

  End Function

#End Region

  <DebuggerStepThrough()>
  Public Function GetTblChildTblRelationsNode(ByVal nTblParam As XmlNode) As XmlNode

    Try
      Return nTblParam.SelectSingleNode("ChildTblRelations")
    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return Nothing
    End Try

  End Function

  <DebuggerStepThrough()>
  Public Function GetTblType(ByVal nTblParam As XmlNode) As TblTypeEnum

    Try
      ' A missing TblType node or non-numeric text throws and returns -1, which matches no
      ' TblTypeEnum member.
      Return CType(Int32.Parse(nTblParam.SelectSingleNode("TblType").InnerText), TblTypeEnum)
    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return CType(-1, TblTypeEnum)
    End Try

  End Function

  Public Function SetTblRedundancyExpressionsOnImpDfn(ByVal nTblParam As XmlNode, ByVal dt As DataTable) As Int32

    Dim nFldList As XmlNodeList = Nothing
    Dim strFldName As String = ""
    Dim strFldExp As String = ""
    Dim intFldsWithExp As Int32 = 0

    Try

      nFldList = GetTblFldNodes(nTblParam)
      If Not nFldList Is Nothing Then
        For Each nFld As XmlNode In nFldList
          ' Passing "" for both fallbacks and trimming makes a missing, empty or blank expression
          ' all fail the check below, so such fields are skipped.
          strFldExp = GetTblFldNodeValue(nFld, "RedundancyFldExpression", "", "", True)
          If Not String.IsNullOrEmpty(strFldExp) Then
            strFldName = GetTblFldFldName(nFld)
            ' Setting Expression turns the column into a computed one; a field name with no
            ' matching column throws, giving -1 while columns already set keep their expressions.
            dt.Columns(strFldName).Expression = strFldExp
            intFldsWithExp += 1
          End If
        Next
      End If

      ' Returns the number of columns that received an expression, 0 when none did.
      Return intFldsWithExp

    Catch ex As Exception
      TeldaRix.clsErrHandler.DisplayError(ex, "")
      Return -1
    End Try

  End Function

#Region "ReverseMapping"

  Private Function GetReverseMappingActive() As Boolean

    ' Reads from _xmlDocImpDfn, so the import definition has to be loaded into that field before
    ' either ReverseMapping function is called.
    Return CBool(clsXML.GetChildElementInnerTextValue(
          _xmlDocImpDfn.DocumentElement, "ReverseMapping/Active", TypeCode.Boolean, Nothing, False, False))

  End Function

  Private Function GetReverseMappingDTransValTblName() As String

    Return CStr(clsXML.GetChildElementInnerTextValue(
          _xmlDocImpDfn.DocumentElement, "ReverseMapping/DTransValTblName", TypeCode.String, Nothing,
          "DTransVal", "DTransVal"))

  End Function

#End Region

  Public Function CreateImportDfnIfDBNullCheckReport(ByVal strImpDfnFullPath As String) As String

    Dim xmlDoc As New XmlDocument
    xmlDoc.Load(strImpDfnFullPath)

    Dim nTbl As XmlNode
    Dim nFld As XmlNode
    Dim nDataMode As XmlNode

    Dim intTmp As FldDataModeEnum
    Dim strDataMode As String
    Dim strDataModeIfNull As String

    Dim nDataModeVal As XmlNode
    Dim nDataModeIfNull As XmlNode
    Dim nDataModeValIfNull As XmlNode

    Dim dtCheck As DataTable = clsDataSQLTools.CreateDataTableDfn(
        New Object() {"Tbl", GetType(String), "Fld", GetType(String), "InsUpd", GetType(String),
          "DM", GetType(String), "Val", GetType(String), "DMIfNull", GetType(String), "ValIfNull", GetType(String), "DoCheck", GetType(Boolean)},
          "", "CheckLog", "")

    Dim drCheck As DataRow

    ' Walks every Ins and Upd setting of every field and records the normal and IfDBNull data mode
    ' and value side by side in dtCheck, one row per field and action.
    For Each nTbl In xmlDoc.DocumentElement.SelectNodes("InsUpdHandling/Tbl")
      For Each nFld In nTbl.SelectNodes("FldList/Fld")

        For Each strInsUpd As String In {"Ins", "Upd"}

          nDataMode = nFld.SelectSingleNode(strInsUpd & "/DataMode")
          Try
            ' A missing DataMode node makes InnerText throw, so that case is recorded as "$ERROR$"
            ' rather than stopping the loop; a parsed code is stored by its enum name.
            intTmp = CType(Int32.Parse(clsNullAndNothing.NullStrOrNothing2Value(nDataMode.InnerText, "0")), FldDataModeEnum)
            strDataMode = intTmp.ToString
          Catch ex As Exception
            strDataMode = "$ERROR$"
          End Try

          nDataModeVal = nFld.SelectSingleNode(strInsUpd & "/DataModeVal")
          nDataModeIfNull = nFld.SelectSingleNode(strInsUpd & "/IfDBNull/DataMode")

          Try
            intTmp = CType(Int32.Parse(clsNullAndNothing.NullStrOrNothing2Value(nDataModeIfNull.InnerText, "0")), FldDataModeEnum)
            strDataModeIfNull = intTmp.ToString
          Catch ex As Exception
            strDataModeIfNull = "$ERROR$"
          End Try

          nDataModeValIfNull = nFld.SelectSingleNode(strInsUpd & "/IfDBNull/DataModeVal")

          drCheck = dtCheck.Rows.Add(
                    nTbl.SelectSingleNode("TblName").InnerText,
                    nFld.SelectSingleNode("FldName").InnerText,
                    strInsUpd,
                    strDataMode,
                    nDataModeVal.InnerText,
                    strDataModeIfNull,
                    nDataModeValIfNull.InnerText)

          ' Flags a row when the IfDBNull settings differ from the normal ones or either mode
          ' failed to read; for example DM "OrigVal" with DMIfNull "FixValOnImpDfn" sets DoCheck
          ' to True, while matching rows leave DoCheck unset.
          If drCheck("DM") <> drCheck("DMIfNull") OrElse drCheck("Val") <> drCheck("ValIfNull") OrElse drCheck("DM") = "$ERROR$" OrElse
              drCheck("DMIfNull") = "$ERROR$" Then
            drCheck("DoCheck") = True
          End If

        Next

      Next
    Next

    Return "ToDo"

  End Function

  ''' <summary>
  ''' Success is 1, a table-level denial is 0 and rule denials and exceptions are negative, so
  ''' values greater than zero mean success.
  ''' </summary>
  Public Enum ActionLogSuccessInfoEnum
    Succeeded = 1
    DeniedByImpDfnOnTable = 0
    DeniedByImpDfnNewDataRule = -11
    DeniedByImpDfnExistDataRule = -12
    FailedByException = -99
  End Enum

  Public Enum DTransStatEnum
    TranslationError = -1
    ToBeTranslated = 0
    TranslationNotFound = 1
    Translated = 2
  End Enum

  Public Enum DataRuleCheckResultEnum
    ErrorOnCheck = -1
    NoResult = 0
    NotCompliant = 1
    Compliant = 2
  End Enum

  Public Enum DataRuleCheckStatEnum
    NotChecked = 0
    InProgress = 1
    Done = 2
  End Enum

  Public Enum DataRuleEnum
    NewDataRule = 1
    ExistDataRule = 2
  End Enum

  ''' <summary>
  ''' Negative codes leave the value to the database default on insert or keep the existing value on
  ''' update; positive codes select the value source.
  ''' </summary>
  Public Enum FldDataModeEnum
    NotDefined = 0
    PreserveExistValOnUpd = -2
    DBDefaultValOnIns = -1
    OrigVal = 1
    FixValOnImpDfn = 2
    DTransVal = 3
    ''' <summary>
    ''' DTransValOrOriginal is an alias with the same value 3 as DTransVal, so a stored 3 cannot be
    ''' told apart between the two names.
    ''' </summary>
    DTransValOrOriginal = DTransVal
    Funct = 4
  End Enum

  ''' <summary>
  ''' ImportError is -1, while 0 to 2 follow the order of processing.
  ''' </summary>
  Public Enum ImportStatEnum
    ToBeImported = 0
    InProgress = 1
    ImportSuccess = 2
    ImportError = -1
  End Enum

  Private Enum MergeMgmtInfoDateModeEnum
    SetToNow = 0
    SetToLatest = 1
    SetToFirst = 2
  End Enum

  ''' <summary>
  ''' GetTblType returns -1 on a read failure, which lies outside these two members.
  ''' </summary>
  Public Enum TblTypeEnum
    LookupTbl = 0
    DataTbl = 1
  End Enum

  Public Enum TranslateColumnModeEnum
    PrimKeyColOnly = 1
    AllButPrimKeyCol = 2
    AllCol = 3
  End Enum

End Class
