<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDTransVal
    Inherits TeldaRix.frmDataGridEditorBasic

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlNewSaveDeleteCancelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblBottomRight
        '
        Me.lblBottomRight.Location = New System.Drawing.Point(389, 644)
        '
        'pnlNewSaveDeleteCancelButtons
        '
        Me.pnlNewSaveDeleteCancelButtons.Location = New System.Drawing.Point(3, 644)
        '
        'frmDTransVal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 679)
        Me.Name = "frmDTransVal"
        Me.Text = "Mapping: Externe / Interne ID-Werte..."
        Me.Controls.SetChildIndex(Me.lblTopLeft, 0)
        Me.Controls.SetChildIndex(Me.lblBottomRight, 0)
        Me.Controls.SetChildIndex(Me.lblTopRight, 0)
        Me.Controls.SetChildIndex(Me.pnlNewSaveDeleteCancelButtons, 0)
        Me.pnlNewSaveDeleteCancelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
