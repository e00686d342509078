<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowDataSetMSGrid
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
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboSelectMainTable = New System.Windows.Forms.ComboBox()
        Me.dgvMaster = New System.Windows.Forms.DataGridView()
        Me.dgvChild = New System.Windows.Forms.DataGridView()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboSelectChildTable = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        CType(Me.dgvMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvChild, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Main-Table:"
        '
        'cboSelectMainTable
        '
        Me.cboSelectMainTable.FormattingEnabled = True
        Me.cboSelectMainTable.Location = New System.Drawing.Point(103, 12)
        Me.cboSelectMainTable.Name = "cboSelectMainTable"
        Me.cboSelectMainTable.Size = New System.Drawing.Size(163, 21)
        Me.cboSelectMainTable.TabIndex = 3
        '
        'dgvMaster
        '
        Me.dgvMaster.AllowUserToAddRows = False
        Me.dgvMaster.AllowUserToOrderColumns = True
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMaster.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvMaster.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMaster.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMaster.Location = New System.Drawing.Point(-1, 39)
        Me.dgvMaster.Name = "dgvMaster"
        Me.dgvMaster.Size = New System.Drawing.Size(1450, 355)
        Me.dgvMaster.TabIndex = 5
        '
        'dgvChild
        '
        Me.dgvChild.AllowUserToAddRows = False
        Me.dgvChild.AllowUserToOrderColumns = True
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvChild.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvChild.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvChild.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvChild.Location = New System.Drawing.Point(-1, 427)
        Me.dgvChild.Name = "dgvChild"
        Me.dgvChild.Size = New System.Drawing.Size(1450, 365)
        Me.dgvChild.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(357, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Child-Tables:"
        '
        'cboSelectChildTable
        '
        Me.cboSelectChildTable.FormattingEnabled = True
        Me.cboSelectChildTable.Location = New System.Drawing.Point(449, 12)
        Me.cboSelectChildTable.Name = "cboSelectChildTable"
        Me.cboSelectChildTable.Size = New System.Drawing.Size(163, 21)
        Me.cboSelectChildTable.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 411)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Child-Table:"
        '
        'frmShowDataSetMSGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1449, 792)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cboSelectChildTable)
        Me.Controls.Add(Me.dgvChild)
        Me.Controls.Add(Me.dgvMaster)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboSelectMainTable)
        Me.Name = "frmShowDataSetMSGrid"
        Me.Text = "frmShowDataSetMSGrid"
        CType(Me.dgvMaster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvChild, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents cboSelectMainTable As ComboBox
    Friend WithEvents dgvMaster As DataGridView
    Friend WithEvents dgvChild As DataGridView
    Friend WithEvents Label2 As Label
    Friend WithEvents cboSelectChildTable As ComboBox
    Friend WithEvents Label3 As Label
End Class
