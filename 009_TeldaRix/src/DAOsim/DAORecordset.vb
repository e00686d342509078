' Presents a DataTable as a cursor-style recordset with a current row index, EOF and BOF flags,
' Move and Find navigation, and Edit, AddNew, Update and Delete, which write single rows back
' through clsDataSQLTools. SetDataTable, called directly or through LoadDataTable, has to run
' first: it builds one DAOField per column and moves to row 0. Every positioning goes through the
' AbsolutePosition setter, which rebinds those shared fields and removes a row left behind by
' Delete. Changing data needs a Dynaset open, then Edit or AddNew, Value writes and Update or
' CancelUpdate.
Option Explicit On
Imports System.Data.Common
Imports TeldaRix.clsDataSQLTools

Namespace DAOsim

<Microsoft.VisualBasic.ComClass(), _
Runtime.InteropServices.ComVisible(True)> _
 Public Class DAORecordset

    Private _dt As DataTable = Nothing
    Private _dvOpenRS As DataView = Nothing
    Private _dvFind As DataView = Nothing
    Private _CurDataRow As DataRow = Nothing
    ''' <summary>
    ''' Index of the last row in _dt, or -1 for an empty or closed table; the setter, AddNew and
    ''' Update keep it in step as rows are removed or added.
    ''' </summary>
    Private _MaxRowIdx As Integer
    'for re-opening recordset
    Private _strTblName As String = ""
    Private _strPrimKeyFldNames As String = ""
    'for RowDelete in Enumeration
    Private _RowDeleted As Boolean = False
    ''' <summary>
    ''' When Nothing, Update and Delete work on the DataTable only and make no database call.
    ''' </summary>
    Private _cnn As DbConnection
    Public Property cnn As DbConnection
        Get
            Return _cnn
        End Get
        Set(value As DbConnection)
            _cnn = value
        End Set
    End Property
    ReadOnly Property DataTable As DataTable
        Get
            Return _dt
        End Get
    End Property 'DataTable
    ReadOnly Property RecordCount As Integer
        Get
            Return _dt.Rows.Count
        End Get
    End Property 'RecordCount 

    Private _NoMatch As Boolean
    ReadOnly Property NoMatch As Boolean
        Get
            Return _NoMatch
        End Get
    End Property 'NoMatch
    Private _EOF As Boolean
    ReadOnly Property EOF As Boolean
        Get
            Return _EOF
        End Get
    End Property 'EOF 
    Private _BOF As Boolean
    ReadOnly Property BOF As Boolean
        Get
            Return _BOF
        End Get
    End Property 'BOF
    Private _Fields As New Collection
    ''' <summary>
    ''' Numeric indexes are zero-based and shifted by one for the one-based Collection, so Fields(0)
    ''' is the first column; a string is looked up by column name, the Collection key. Any other
    ''' index type, Long included, returns Nothing.
    ''' </summary>
    Public ReadOnly Property Fields(ByVal Item As Object) As DAOField
        Get
            Select Case Type.GetTypeCode(Item.GetType)
                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32
                    Return CType(_Fields.Item(CInt(Item + 1)), DAOField)
                Case TypeCode.String
                    Return CType(_Fields.Item(Item.ToString), DAOField)
            End Select
            Return Nothing
        End Get
    End Property
    Private _AbsolutePosition As Integer
    ''' <summary>
    ''' The setter is the one place that changes the current row: it applies a pending Delete, then
    ''' either binds the row at the requested index or, when out of range, clears the current row
    ''' and raises EOF or BOF.
    ''' </summary>
    Public Property AbsolutePosition As Integer
        Get
            Return _AbsolutePosition
        End Get
        Set(ByVal value As Integer)
            ' The removed row sat at the old position, so targets at or after it shift down by
            ' one. Example: row 3 is deleted, MoveNext asks for 4, which becomes 3, the row that
            ' followed; MovePrevious asks for 2, which stays 2.
            If _RowDeleted = True Then
                _dt.Rows.Remove(_CurDataRow)
                _MaxRowIdx -= 1
                If value >= Me._AbsolutePosition Then
                    value -= 1
                End If
                _RowDeleted = False
            End If

            If value >= 0 AndAlso value <= _MaxRowIdx Then
                _AbsolutePosition = value
                _CurDataRow = _dt.Rows(_AbsolutePosition)
                SetFieldsValues()
                _EOF = False
                _BOF = False
            Else
                'then empty table
                _AbsolutePosition = -1
                _CurDataRow = Nothing
                ' An empty table raises both flags; otherwise only the overrun side is raised:
                ' with rows 0 to 2, asking for 3 sets EOF and asking for -1 sets BOF.
                If value > _MaxRowIdx OrElse _MaxRowIdx = -1 Then _EOF = True
                If value < 0 OrElse _MaxRowIdx = -1 Then _BOF = True
            End If
        End Set
    End Property 'AbsolutePosition
    Private _Updatable As Boolean
    ReadOnly Property Updatable As Boolean
        Get
            Return _Updatable
        End Get
    End Property
    ''' <summary>
    ''' Sort and Filter neither reorder nor hide rows of this recordset; only OpenRecordset applies
    ''' them.
    ''' </summary>
    Private _Sort As String = ""
    Public Property Sort As String
        Get
            Return _Sort
        End Get
        Set(value As String)
            _Sort = value
        End Set
    End Property
    Private _Filter As String = ""
    Public Property Filter As String
        Get
            Return _Filter
        End Get
        Set(value As String)
            _Filter = value
        End Set
    End Property
    Private _InsertRecPrimKeyMode As clsDataSQLTools.PrimKeyFldValueGenModeEnum = PrimKeyFldValueGenModeEnum.DBAutoVal
    Public Property InsertRecPrimKeyMode As PrimKeyFldValueGenModeEnum
        Get
            Return _InsertRecPrimKeyMode
        End Get
        Set(value As PrimKeyFldValueGenModeEnum)
            _InsertRecPrimKeyMode = value
        End Set
    End Property
    Public Enum OpenDaoRecordsetTypeEnum
        dbOpenSnapshot = 0
        dbOpenDynaset = 1
    End Enum
    Public Sub SetCnn(ByVal cnn As DbConnection)
        _cnn = cnn
    End Sub

    ''' <summary>
    ''' Fetches the rows for strTblNameOrSelect on _cnn, so the connection must be set beforehand,
    ''' then passes the result to SetDataTable with the same open type and key names.
    ''' </summary>
    Public Sub LoadDataTable(ByVal strTblNameOrSelect As String, _
        ByVal intOpenType As OpenDaoRecordsetTypeEnum, _
        Optional ByVal strTblName As String = "", _
        Optional ByVal strPrimKeyFldNames As String = "")
        Dim dt As DataTable = Nothing

        Select Case intOpenType
            Case OpenDaoRecordsetTypeEnum.dbOpenDynaset
                dt = clsDataSQLTools.GetDataTable(_cnn, strTblNameOrSelect, "", "", strTblName, Nothing, Nothing, Nothing, True, True, False, Nothing, False, False)
            Case Else
                'OpenDaoRecordsetTypeEnum.dbOpenSnapshot
                dt = clsDataSQLTools.GetDataTableByReader(_cnn, strTblNameOrSelect, "", "", strTblName, Nothing, CType(-1, LoadOption), False, strPrimKeyFldNames)
        End Select
        SetDataTable(dt, intOpenType, strTblName, strPrimKeyFldNames)
    End Sub

    ''' <summary>
    ''' Replaces the data wholesale: the open type decides Updatable, and the table and key names
    ''' are kept for later writes and for OpenRecordset.
    ''' </summary>
    Public Sub SetDataTable(ByVal dt As DataTable, _
        ByVal intOpenType As OpenDaoRecordsetTypeEnum, _
        Optional strTblName As String = "", _
        Optional ByVal strPrimKeyFldNames As String = "")

        Select Case intOpenType
            Case OpenDaoRecordsetTypeEnum.dbOpenDynaset
                _Updatable = True
            Case Else
                'OpenDaoRecordsetTypeEnum.dbOpenSnapshot
                _Updatable = False
        End Select

        _strTblName = strTblName
        _strPrimKeyFldNames = strPrimKeyFldNames

        _dt = dt
        _MaxRowIdx = _dt.Rows.Count - 1
        ' The fields must exist before positioning, because the AbsolutePosition setter rebinds
        ' them through SetFieldsValues. An empty table goes to -1, which raises both EOF and BOF.
        CreateFieldsCollection()
        If _dt.Rows.Count >= 1 Then
            AbsolutePosition = 0
        Else
            'empty table
            AbsolutePosition = -1
        End If
    End Sub 'SetDataTable

    ''' <summary>
    ''' Columns are added in ordinal order, so the Collection's one-based index i + 1 matches column
    ''' ordinal i; SetFieldsValues and Update rely on this when walking the fields by index.
    ''' </summary>
    Private Sub CreateFieldsCollection()
        _Fields = New Collection
        Dim DAOFld As DAOField
        For Each Col As DataColumn In _dt.Columns
            DAOFld = New DAOField
            DAOFld.Name = Col.ColumnName
            DAOFld.OrdinalPosition = Col.Ordinal
            DAOFld.FieldSize = Col.MaxLength
            _Fields.Add(DAOFld, Col.ColumnName)
        Next
    End Sub 'CreateFieldsCollection

    ''' <summary>
    ''' The recordset link lets the Value setter check Updatable, and assigning the row clears each
    ''' ValueWasSet flag.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub SetFieldsValues()
        Dim DAOFld As DAOField
        For i = 0 To _dt.Columns.Count - 1
            DAOFld = CType(_Fields.Item(i + 1), DAOField)
            DAOFld.CurDataRow = _CurDataRow
            DAOFld.Recordset = Me
        Next
    End Sub

    Public Sub Edit()
        If Not _Updatable Then Throw New Exception("This recordset was not opened as Dynaset -> Editing is not possible!")
        _InEdit = True
    End Sub 'Edit
    Private _InEdit As Boolean = False
    Public Sub AddNew()
        If Not _Updatable Then Throw New Exception("This recordset was not opened as Dynaset -> Updating to database is not possible!")
        Dim dr As DataRow
        If _RowDeleted Then
            _dt.Rows.Remove(_CurDataRow)
            _MaxRowIdx -= 1
            _RowDeleted = False
        End If
        ' The new row stays detached from _dt until Update adds it, while _AbsolutePosition still
        ' points at the record that was current before.
        dr = _dt.NewRow()
        _CurDataRow = dr
        SetFieldsValues()
        _InEdit = True
    End Sub 'AddNew
    ''' <summary>
    ''' A detached row from AddNew is appended to _dt and passed to InsertRecordToDB; any other row
    ''' goes to UpdateRecordToDB with the stored table and key names. With blnSaveToDB False no
    ''' database call is made and the row keeps its pending DataRow state.
    ''' </summary>
    Public Sub Update(Optional ByVal blnSaveToDB As Boolean = True)
        If Not _Updatable Then Throw New Exception("This recordset was not opened as Dynaset -> Updating to database is not possible!")
        If Not _InEdit Then Throw New Exception("Edit-Method was not called before Update-Method!")
        ' Collects the names of fields whose Value was not assigned since the row was bound; an
        ' empty list is passed on as Nothing. It is built before repositioning, because rebinding
        ' clears every ValueWasSet flag.
        Dim colChgList As New List(Of String)
        For i = 0 To _dt.Columns.Count - 1
            Dim DAOFld As DAOField = CType(_Fields.Item(i + 1), DAOField)
            If Not DAOFld.ValueWasSet Then
                colChgList.Add(DAOFld.Name)
            End If
        Next
        If colChgList.Count = 0 Then
            colChgList = Nothing
        End If

        If _CurDataRow.RowState = DataRowState.Detached Then
            _dt.Rows.Add(_CurDataRow)
            _MaxRowIdx = _dt.Rows.Count - 1
            AbsolutePosition = _MaxRowIdx
            If blnSaveToDB AndAlso _cnn IsNot Nothing Then
                If clsDataSQLTools.InsertRecordToDB(_cnn, _CurDataRow, _strTblName, _
                    _InsertRecPrimKeyMode, _strPrimKeyFldNames, False, colChgList, True, True, False, _
                    clsErrHandler.ExHandlingModeEnum.ThrowEx, Nothing, Nothing) Is Nothing Then
                    Throw New Exception("Insert failed!")
                End If
            End If
            If blnSaveToDB Then
                _CurDataRow.AcceptChanges()
            End If
            _InEdit = False
            Exit Sub
        Else
            If blnSaveToDB AndAlso _cnn IsNot Nothing Then
                If clsDataSQLTools.UpdateRecordToDB(_cnn, _CurDataRow, _
                    _strTblName, _strPrimKeyFldNames, colChgList, True, Nothing) < 0 Then
                    Throw New Exception("Update failed!")
                End If
            End If
            If blnSaveToDB Then
                _CurDataRow.AcceptChanges()
            End If
            _InEdit = False
        End If

    End Sub 'Update

    Public Sub CancelUpdate()
        ' Reverts the row to its last accepted values. A row from AddNew is dropped and the record
        ' that was current before comes back.
        If _CurDataRow.RowState = DataRowState.Detached Then
            ' AddNew left _AbsolutePosition unchanged, so assigning it again reloads that row from
            ' _dt and rebinds the fields; on an empty table it stays -1.
            AbsolutePosition = _AbsolutePosition
        Else
            _CurDataRow.RejectChanges()
        End If
        _InEdit = False
    End Sub

    ''' <summary>
    ''' Deletes in the database first when a connection is set, and only then marks the DataRow
    ''' deleted; the row leaves _dt on the next positioning or AddNew, which is when later positions
    ''' shift.
    ''' </summary>
    Public Sub Delete()
        If Not _Updatable Then Throw New Exception("This recordset was not opened as Dynaset -> Deleting is not possible!")
        If _CurDataRow Is Nothing OrElse _AbsolutePosition < 0 Then Throw New Exception("No current record -> Deleting is not possible!")
        Dim bln As Boolean = False
        If _cnn IsNot Nothing Then
            If clsDataSQLTools.DeleteRecordInDB(_cnn, _CurDataRow, _strTblName, _strPrimKeyFldNames, Nothing) > 0 Then
                bln = True
            Else
                bln = False
                Throw New Exception("Deletion of Row failed!")
            End If
        Else
            bln = True
        End If
        If bln Then
            _CurDataRow.Delete()
            _RowDeleted = True
        End If
    End Sub

    ''' <summary>
    ''' Hands the whole table to clsDataSQLTools.SaveDataTableToDB with the stored table and key
    ''' names, forwarding the ByRef counters and flags. Exceptions are not rethrown: they are shown
    ''' to the user and reported through blnError. Skip columns may be separated by commas or
    ''' semicolons.
    ''' </summary>
    Public Sub SaveDataTableToDB(Optional ByVal intDataPerm As clsEnums.PermValEnum = clsEnums.PermValEnum.permVal_EditAddDelete, _
                                 Optional ByRef blnError As Boolean = False, _
                                 Optional ByRef intCntDel As Integer = -1, _
                                 Optional ByRef intCntIns As Integer = -1, _
                                 Optional ByRef intCntUpd As Integer = -1, _
                                 Optional ByRef blnPermMissing As Boolean = False, _
                                 Optional strSkipColumnNameList As String = "")
        Try
            Dim lstColNames As List(Of String) = Nothing
            If Not String.IsNullOrEmpty(strSkipColumnNameList) Then
                lstColNames = clsString.ValueListStringToList(strSkipColumnNameList.Replace(",", ";"), ";", True, False, False)
            End If
            clsDataSQLTools.SaveDataTableToDB(_cnn, _dt, intDataPerm, _
                            _strTblName, _strPrimKeyFldNames, _InsertRecPrimKeyMode, _
                            True, lstColNames, True, False, False,
                            blnError, blnPermMissing, True,
                            intCntDel, Nothing, intCntIns, Nothing, intCntUpd, Nothing,
                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Catch ex As Exception
            clsErrHandler.DisplayError(ex, "", clsErrHandler.ExHandlingModeEnum.ShowMsg, clsEnums.OkProtectionLevelEnum.None, "", "Error-Display", True)
            blnError = True
        End Try
    End Sub 'SaveDataTableToDB

    ''' <summary>
    ''' _RowDeleted is cleared before the positioning call, so the setter does not try to remove a
    ''' row from the released table; with _MaxRowIdx at -1 that call raises EOF and BOF.
    ''' </summary>
    Public Sub Close()
        _InEdit = False
        _RowDeleted = False
        _Fields = Nothing
        _CurDataRow = Nothing
        _dt = Nothing
        _MaxRowIdx = -1
        AbsolutePosition = -1
    End Sub 'Close

    ''' <summary>
    ''' MoveNext and MovePrevious always go through the setter, so stepping past either end sets EOF
    ''' or BOF and position -1; the other Move methods do nothing on an empty table.
    ''' </summary>
    Public Sub MoveNext()
        AbsolutePosition += 1
    End Sub 'MoveNext
    Public Sub MovePrevious()
        AbsolutePosition -= 1
    End Sub 'MovePrevious
    Public Sub MoveFirst()
        If Not _MaxRowIdx.Equals(-1) Then AbsolutePosition = 0
    End Sub 'MoveFirst
    Public Sub MoveLast()
        If Not _MaxRowIdx.Equals(-1) Then AbsolutePosition = _MaxRowIdx
    End Sub 'MoveLast
    Public Sub Move(intRowsCnt As Integer)
        If Not _MaxRowIdx.Equals(-1) Then AbsolutePosition = _AbsolutePosition + intRowsCnt
    End Sub 'Move(intRowsCnt)

    ''' <summary>
    ''' Select's result order can differ from row order, so matches are sorted by their index in _dt
    ''' and the lowest becomes current. Without a match the position stays unchanged.
    ''' </summary>
    Public Sub FindFirst(ByVal strCrit As String)
        _NoMatch = True
        Dim drows() As DataRow
        drows = _dt.Select(strCrit)
        Array.Sort(drows, Function(a As DataRow, b As DataRow) _dt.Rows.IndexOf(a).CompareTo(_dt.Rows.IndexOf(b)))
        If drows.Length > 0 Then
            _NoMatch = False
            AbsolutePosition = _dt.Rows.IndexOf(drows(0))
        Else
            _NoMatch = True
        End If

    End Sub 'FindFirst
    Public Sub FindLast(ByVal strCrit As String)
        _NoMatch = True
        Dim drows() As DataRow
        drows = _dt.Select(strCrit)
        Array.Sort(drows, Function(a As DataRow, b As DataRow) _dt.Rows.IndexOf(a).CompareTo(_dt.Rows.IndexOf(b)))
        If drows.Length > 0 Then
            _NoMatch = False
            AbsolutePosition = _dt.Rows.IndexOf(drows(drows.Length - 1))
        Else
            _NoMatch = True
        End If
    End Sub 'FindLast
    ''' <summary>
    ''' Looks for the first match after the current row. Example: current row 2 with matches at rows
    ''' 1, 4 and 7 gives row 4; current row 7 gives no match, or row 1 when
    ''' blnFindFirstAgainIfNoMatch is set, which also sets blnMatchByFindFirst.
    ''' </summary>
    Public Sub FindNext(ByVal strCrit As String, _
                        Optional ByVal blnFindFirstAgainIfNoMatch As Boolean = False, _
                        Optional ByRef blnMatchByFindFirst As Boolean = False)

        'find on rows from current row on to end of table
        Dim drShortened As DataRow = Nothing
        _NoMatch = True
        If _MaxRowIdx.Equals(-1) Then Exit Sub
        Dim drows() As DataRow
        drows = _dt.Select(strCrit)
        Dim intRowCnt As Integer = drows.Length
        Dim idxCandidate As Integer = -1
        If intRowCnt > 0 Then
            Array.Sort(drows, Function(a As DataRow, b As DataRow) _dt.Rows.IndexOf(a).CompareTo(_dt.Rows.IndexOf(b)))

            If Me._AbsolutePosition = -1 OrElse _dt.Rows.IndexOf(drows(drows.Length - 1)) <= Me._AbsolutePosition Then
                _NoMatch = True
                blnMatchByFindFirst = False
                If blnFindFirstAgainIfNoMatch Then
                    AbsolutePosition = _dt.Rows.IndexOf(drows(0))
                    _NoMatch = False
                    blnMatchByFindFirst = True
                End If
            Else
                For i = 0 To intRowCnt - 1
                    drShortened = drows(i)
                    idxCandidate = _dt.Rows.IndexOf(drShortened)
                    If CInt(idxCandidate) > Me._AbsolutePosition Then
                        _NoMatch = False
                        blnMatchByFindFirst = False
                        AbsolutePosition = idxCandidate
                        Exit For
                    End If
                Next i
            End If
        Else
            _NoMatch = True
        End If

    End Sub 'FindNext

    ''' <summary>
    ''' Mirrors FindNext backwards, scanning the sorted matches from the end for the first index
    ''' below the current row. Example: current row 5 with matches at 1, 4 and 7 gives row 4. When
    ''' no earlier match exists, the wrap option jumps to the lowest-indexed match.
    ''' </summary>
    Public Sub FindPrevious(ByVal strCrit As String, _
                            Optional ByVal blnFindFirstAgainIfNoMatch As Boolean = False, _
                            Optional ByRef blnMatchByFindFirst As Boolean = False)

        Dim drShortened As DataRow = Nothing
        _NoMatch = True
        If _MaxRowIdx.Equals(-1) Then Exit Sub
        Dim drows() As DataRow
        drows = _dt.Select(strCrit)
        Array.Sort(drows, Function(a As DataRow, b As DataRow) _dt.Rows.IndexOf(a).CompareTo(_dt.Rows.IndexOf(b)))
        Dim intRowCnt As Integer = drows.Length
        Dim idxCandidate As Integer = -1

        If intRowCnt > 0 Then

            If Me._AbsolutePosition = -1 OrElse _dt.Rows.IndexOf(drows(0)) >= Me._AbsolutePosition Then
                _NoMatch = True
                blnMatchByFindFirst = False
                If blnFindFirstAgainIfNoMatch Then
                    AbsolutePosition = _dt.Rows.IndexOf(drows(0))
                    _NoMatch = False
                    blnMatchByFindFirst = True
                End If
            Else
                For i As Integer = intRowCnt - 1 To 0 Step -1
                    drShortened = drows(i)
                    idxCandidate = _dt.Rows.IndexOf(drShortened)
                    If CInt(idxCandidate) < Me._AbsolutePosition Then
                        _NoMatch = False
                        blnMatchByFindFirst = False
                        AbsolutePosition = idxCandidate
                        Exit For
                    End If
                Next i
            End If
        Else
            _NoMatch = True
            blnMatchByFindFirst = False
        End If

    End Sub 'FindPrevious

    ''' <summary>
    ''' DataRowCollection.Find searches the table's PrimaryKey columns, so this needs a key set on
    ''' _dt.
    ''' </summary>
    Public Sub FindByPrimKeyValue(ByVal objPkVal As Object)
        Dim dr As DataRow
        dr = _dt.Rows.Find(objPkVal)
        If dr IsNot Nothing Then
            _NoMatch = False
            AbsolutePosition = _dt.Rows.IndexOf(dr)
        Else
            _NoMatch = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a separate recordset from the rows selected by Filter and ordered by Sort; the rows
    ''' are copied into a new table, so changes in one recordset do not reach the other. It shares
    ''' _cnn and the stored names, and intOpenType decides whether it is updatable.
    ''' </summary>
    Public Function OpenRecordset(ByVal intOpenType As OpenDaoRecordsetTypeEnum) As DAORecordset
        Dim rs As New DAORecordset
        rs.cnn = _cnn
        _dvOpenRS = New DataView(_dt)
        _dvOpenRS.RowFilter = _Filter
        _dvOpenRS.Sort = _Sort
        Dim dt As DataTable = _dvOpenRS.ToTable(_strTblName)
        If _dt.PrimaryKey.Length > 0 Then
            ' DataView.ToTable does not carry the primary key over, so it is rebuilt by column
            ' name; FindByPrimKeyValue on the new recordset depends on it.
            dt.PrimaryKey = Array.ConvertAll(_dt.PrimaryKey, Function(c As DataColumn) dt.Columns(c.ColumnName))
        End If
        rs.SetDataTable(dt, intOpenType, _strTblName, _strPrimKeyFldNames)
        Return rs
    End Function 'OpenRecordset

End Class 'DAORecordset
End Namespace
