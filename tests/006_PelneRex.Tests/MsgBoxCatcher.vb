Imports System.Windows.Forms

''' <summary>
''' Closes the message boxes that the code under test shows and records their texts, so that a test
''' can check them instead of hanging on a modal dialog. It ticks inside the dialog's own message loop.
''' </summary>
Friend Class MsgBoxCatcher
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private WithEvents _tmr As New Timer With {.Interval = 100}

    Public Sub New()
        _tmr.Start()
    End Sub

    Private Sub _tmr_Tick(sender As Object, e As EventArgs) Handles _tmr.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If frm.Modal Then
                Dim fld = frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Texts.Add(frm.Text & ": " & If(fld IsNot Nothing, CStr(fld.GetValue(frm)), ""))
                frm.Close()
            End If
        Next
    End Sub

    Public ReadOnly Property AllText As String
        Get
            Return String.Join(vbLf, Texts)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmr.Stop()
        _tmr.Dispose()
    End Sub

End Class
