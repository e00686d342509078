' Shows a modal choice dialog whose caption buttons start hidden and are revealed one per caption,
' so the caller sees only as many choices as it supplied. The caller sets the info text and
' captions, calls ShowDialog, then reads ReturnID and DialogResultCOM. A click stores the button's
' index in ReturnID and sets DialogResult, which closes the modal form. Cancel, or never clicking
' a choice, leaves ReturnID at Int32.MinValue.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<ComClass(), ComVisible(True)>
Public Class frmGetValueFromDialogButtons
    ''' <summary>
    ''' Int32.MinValue marks "no choice made"; only the btnChoose handlers replace it with 0 to 4.
    ''' </summary>
    Private _ReturnID As Integer = Int32.MinValue

    Public Sub New()
        InitializeComponent()
        ' Only direct children of the form are visited, so buttons inside a container on the form
        ' would keep their designer visibility.
        For Each ctrl As Control In Me.Controls
            If TypeOf (ctrl) Is Button Then
                If ctrl.Equals(btnCancel) = False Then
                    ctrl.Visible = False
                End If
            End If
        Next
    End Sub

    Public ReadOnly Property ReturnID() As Integer
        Get
            Return Me._ReturnID
        End Get
    End Property
    Public ReadOnly Property DialogResultCOM() As clsEnums.DialogResultEnum
        Get
            ' Converts by the numeric value of the WinForms DialogResult, so COM callers get OK or
            ' Cancel as that enum's member with the same number.
            Return CType(Me.DialogResult, clsEnums.DialogResultEnum)
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
    End Sub

    Public Sub SetInfoText(strInfoText As String)
        Me.txtInfoText.Text = strInfoText
    End Sub

    Public Sub SetButtonCaptions_0to4(c0 As String, Optional c1 As String = "", Optional c2 As String = "", Optional c3 As String = "", Optional c4 As String = "")
        Dim lstCaptions As New List(Of String)
        lstCaptions.Add(c0)
        ' Empty captions are skipped rather than kept as gaps, so later captions move down. With
        ' c0 "Yes", c1 "", c2 "No", the result is {"Yes", "No"}: "No" lands on btnChoose1 and its
        ' click returns ReturnID 1, not 2.
        If String.IsNullOrEmpty(c1) = False Then lstCaptions.Add(c1)
        If String.IsNullOrEmpty(c2) = False Then lstCaptions.Add(c2)
        If String.IsNullOrEmpty(c3) = False Then lstCaptions.Add(c3)
        If String.IsNullOrEmpty(c4) = False Then lstCaptions.Add(c4)
        Dim Captions As String() = lstCaptions.ToArray
        Me.SetButtonCaptions(Captions)
    End Sub

    Public Sub SetButtonCaptions(ByRef CaptionsArr() As String)
        Try
            Dim cntr As Integer = 0
            For Each strCaption In CaptionsArr
                ' Button i is found by the name "btnChoose" & i. If no control has that name, the
                ' lookup yields Nothing and the next line throws. The catch then shows the
                ' exception text, and buttons already filled stay visible.
                Dim b As Button = CType(Me.Controls.Item("btnChoose" & cntr.ToString), Button)
                b.Visible = True
                b.Text = strCaption
                cntr += 1
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnChoose0_Click(sender As Object, e As EventArgs) Handles btnChoose0.Click
        Me._ReturnID = 0
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub btnChoose1_Click(sender As Object, e As EventArgs) Handles btnChoose1.Click
        Me._ReturnID = 1
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub btnChoose2_Click(sender As Object, e As EventArgs) Handles btnChoose2.Click
        Me._ReturnID = 2
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub btnChoose3_Click(sender As Object, e As EventArgs) Handles btnChoose3.Click
        Me._ReturnID = 3
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub btnChoose4_Click(sender As Object, e As EventArgs) Handles btnChoose4.Click
        Me._ReturnID = 4
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me._ReturnID = Int32.MinValue
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub ShowDialog()
        ' Shadows the base overloads with a parameterless Sub that returns nothing. Callers read
        ' ReturnID or DialogResultCOM once it returns.
        MyBase.ShowDialog()
    End Sub

    Public Sub Hide()
        MyBase.Hide()
    End Sub

End Class
