' Exposes one column of a recordset's current row as a field object. DAORecordset creates one per
' column and rebinds all of them to each new current row. Value reads or writes that row at
' OrdinalPosition, and a write is refused unless the owning recordset is updatable. ValueWasSet
' tells Update whether Value was assigned since the last rebinding.
Namespace DAOsim
<Microsoft.VisualBasic.ComClass(), _
Runtime.InteropServices.ComVisible(True)> _
Public Class DAOField

    Private _Recordset As DAORecordset = Nothing
    Public Property Recordset As DAORecordset
        Get
            Return _Recordset
        End Get
        Set(value As DAORecordset)
            _Recordset = value
        End Set
    End Property

    Private _CurDataRow As DataRow = Nothing
    Public Property CurDataRow As DataRow
        Get
            Return _CurDataRow
        End Get
        Set(ByVal value As DataRow)
            _CurDataRow = value
            ' Rebinding to another row starts a fresh change record, so a write made on the
            ' previous row is not reported for this one.
            _ValueWasSet = False
        End Set
    End Property

    Private _Name As String = ""
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Value As Object
        Get
            Return CurDataRow(OrdinalPosition)
        End Get
        Set(ByVal value As Object)
            If Not _Recordset.Updatable Then Throw New Exception("Value can not be set without AddNew- or Edit-Method call before!")
            CurDataRow(OrdinalPosition) = value
            _ValueWasSet = True
        End Set
    End Property

    Public Sub SetValue(objValue As Object)
        Me.Value = objValue
    End Sub

    Public Property OrdinalPosition As Integer

    Public Property FieldSize As Integer

    Private _ValueWasSet As Boolean = False
    Public ReadOnly Property ValueWasSet() As Boolean
        Get
            Return _ValueWasSet
        End Get
    End Property

End Class 'DAOField
End Namespace
