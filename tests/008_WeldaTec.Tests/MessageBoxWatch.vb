Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Closes the message boxes a form shows while a test drives it and keeps their texts, so that a
''' job that ends in an error box fails its test instead of waiting for a click.
''' </summary>
Public Class MessageBoxWatch
    Implements IDisposable

    Public ReadOnly Property Texts As New List(Of String)
    Private ReadOnly _Owner As Form
    Private ReadOnly _Timer As Threading.Timer

    Public Sub New(owner As Form)
        _Owner = owner
        _Timer = New Threading.Timer(Sub(state) _Owner.BeginInvoke(New Action(AddressOf CloseBoxes)), Nothing, 1000, 1000)
    End Sub

    Private Sub CloseBoxes()
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If frm.GetType.Name.IndexOf("MessageBox", StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
            ' Mono's message box form keeps its text in a private field.
            Dim fld As FieldInfo = frm.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Texts.Add(If(fld Is Nothing, frm.Text, CStr(fld.GetValue(frm))))
            frm.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Dispose()
    End Sub

End Class
