''' <summary>
''' Pairs an integer ID with a name, both set by the constructor.
''' </summary>
Public Class clsIDNameItem

    Public Property ID As Integer = 0
    Public Property Name As String = ""

    Public Sub New(ID As Integer, strName As String)
        Me.ID = ID : Me.Name = strName
    End Sub

End Class
