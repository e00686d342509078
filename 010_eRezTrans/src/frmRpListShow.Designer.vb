<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRpListShow
    Inherits System.Windows.Forms.Form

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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ctlRpList = New System.Windows.Forms.DataGridView()
        CType(Me.ctlRpList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ctlRpList
        '
        Me.ctlRpList.AllowUserToAddRows = False
        Me.ctlRpList.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ctlRpList.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ctlRpList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ctlRpList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlRpList.Location = New System.Drawing.Point(0, 0)
        Me.ctlRpList.Name = "ctlRpList"
        Me.ctlRpList.ReadOnly = True
        Me.ctlRpList.RowHeadersWidth = 20
        Me.ctlRpList.Size = New System.Drawing.Size(928, 545)
        Me.ctlRpList.TabIndex = 0
        '
        'frmRpListShow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(928, 545)
        Me.Controls.Add(Me.ctlRpList)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Name = "frmRpListShow"
        Me.Text = "Rezept-Übersicht"
        CType(Me.ctlRpList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctlRpList As System.Windows.Forms.DataGridView
End Class
