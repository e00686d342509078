''' <summary>
''' Shows message boxes from the public Test1 method and from the Button1 click; the constructor
''' must call InitializeComponent before any designer-created control exists.
''' </summary>
Public Class frmBase
    Public Sub Test1(ByVal strIn As String)
        MsgBox(strIn)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        MsgBox("hello")
    End Sub

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub lblTopLeft_Click(sender As Object, e As EventArgs) Handles lblTopLeft.Click

    End Sub
End Class
