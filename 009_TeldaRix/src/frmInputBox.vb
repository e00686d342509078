' Shows a text input dialog for COM callers with optional checks on the entered text. The caller
' sets the texts and limits before showing the form, then reads DlgReturnOK and GetInputText. OK
' runs the length checks, then the pattern check, and closes the form only if both pass. Otherwise
' it shows a message and leaves the form open. Cancel closes the form only while AllowInputCancel
' is True.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

<ComClass(), ComVisible(True)>
Public Class frmInputBox

    Private _DlgReturnOK As Boolean = False

    ''' <summary>
    ''' -1 disables the length limit. The Check functions test for exactly -1, so any other value,
    ''' including 0, is enforced.
    ''' </summary>
    Private _InputTextMaxLen As Integer = -1
    Private _InputTextMinLen As Integer = -1
    Private _InputRegExMatchExpr As String = ""
    Private _AllowInputCancel As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetWindowText(strText As String)
        Me.Text = strText
    End Sub
    Public Sub SetPromptText(strText As String)
        Me.lblPromt.Text = strText
    End Sub
    Public Sub SetInputText(strText As String)
        Me.txtInput.Text = strText
    End Sub
    Public Function GetInputText() As String
        Return Me.txtInput.Text
    End Function
    Public Function DlgReturnOK() As Boolean
        Return Me._DlgReturnOK
    End Function

    Public Property InputTextMaxLen() As Integer
        Get
            Return Me._InputTextMaxLen
        End Get
        Set(value As Integer)
            Me._InputTextMaxLen = value
        End Set
    End Property
    Public Function CheckInputTextMaxLen() As Boolean
        ' With a maximum of 5, "abcdef" (length 6) gives False, while "abcde" passes.
        Return If(Me.InputTextMaxLen = -1, True, Me.txtInput.Text.Length <= Me.InputTextMaxLen)
    End Function

    Public Property InputTextMinLen() As Integer
        Get
            Return Me._InputTextMinLen
        End Get
        Set(value As Integer)
            Me._InputTextMinLen = value
        End Set
    End Property
    Public Function CheckInputTextMinLen() As Boolean
        Return If(Me.InputTextMinLen = -1, True, Me.txtInput.Text.Length >= Me.InputTextMinLen)
    End Function

    Public Property InputRegExMatchExpr() As String
        Get
            Return Me._InputRegExMatchExpr
        End Get
        Set(value As String)
            Me._InputRegExMatchExpr = value
        End Set
    End Property
    Public Function CheckInputRegExMatchExp() As Boolean
        ' Any match anywhere in the text counts, so an unanchored pattern such as "\d" accepts
        ' "ab1". Anchor the pattern with ^ and $ to require the whole input to fit.
        Return If(String.IsNullOrEmpty(Me.InputRegExMatchExpr), True, Regex.Matches(Me.GetInputText, Me.InputRegExMatchExpr).Count > 0)
    End Function

    Public Property AllowInputCancel() As Boolean
        Get
            Return Me._AllowInputCancel
        End Get
        Set(value As Boolean)
            Me._AllowInputCancel = value
        End Set
    End Property

    Public Sub Show()
        MyBase.Show()
    End Sub
    ''' <summary>
    ''' Declared with no return type, so it returns Object boxing the base DialogResult.
    ''' </summary>
    Public Function ShowDialog()
        Return MyBase.ShowDialog
    End Function
    Public Sub Close()
        MyBase.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' When cancelling is not allowed, only the message is shown; DialogResult stays unset, so
        ' the modal form stays open.
        If Me.AllowInputCancel = False Then
            MsgBox("Für diesen Eingabe-Dialog ist 'Abbrechen' nicht möglich/erlaubt!")
        Else
            Me._DlgReturnOK = False
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Both limits are printed even when one is -1, which means unlimited. The placeholders {0}
        ' to {5} are filled by chained Replace calls, and the current length is appended at the
        ' end.
        If Me.CheckInputTextMinLen = False OrElse Me.CheckInputTextMaxLen = False Then
            MsgBox("Für diese Eingabe ist eine Minimale und/oder Maximale Eingabe definiert!" &
                   "{0}Maximal: {1}{2}Minimal: {3}{4}Zeichen.{5}(aktuell: ".Replace("{0}", vbCrLf & vbCrLf).Replace("{1}", Me.InputTextMaxLen.ToString).Replace("{2}", vbCrLf).Replace("{3}", Me.InputTextMinLen.ToString).Replace("{4}", vbCrLf & vbCrLf).Replace("{5}", vbCrLf & vbCrLf) & Me.txtInput.Text.Length.ToString & ")")
            Return
        End If
        ' The pattern check runs only after both length checks pass, so at most one message
        ' appears per click.
        If Me.CheckInputRegExMatchExp = False Then
            MsgBox("Die Eingabe entspricht nicht dem erwarteten Eingabe-Format!{0}(Prüfung über Regulärer Ausrdruck){1}RegEx: {2}".Replace("{0}", vbCrLf).Replace("{1}", vbCrLf & vbCrLf).Replace("{2}", Me.InputRegExMatchExpr))
            Return
        End If
        ' _DlgReturnOK is set before DialogResult, so it is already True when the modal call
        ' returns.
        Me._DlgReturnOK = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
