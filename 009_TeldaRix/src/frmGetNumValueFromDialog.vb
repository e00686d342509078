''' <summary>
''' Dialog zur Eingabe eines numerischen Werts (clsToolsDiv.GetNumValueFromDialog): OK und Abbrechen setzen DialogResult.
''' </summary>
Public Class frmGetNumValueFromDialog

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
