Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmFileCopyJob
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    Private components As IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.dgvCopyList = New System.Windows.Forms.DataGridView()
        Me.btnAddJobDlg = New System.Windows.Forms.Button()
        Me.btnStartCopy = New System.Windows.Forms.Button()
        Me.lblPgrInfo = New System.Windows.Forms.Label()
        Me.lblInfoShow = New System.Windows.Forms.Label()
        CType(Me.dgvCopyList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvCopyList
        '
        Me.dgvCopyList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvCopyList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCopyList.Location = New System.Drawing.Point(16, 100)
        Me.dgvCopyList.Margin = New System.Windows.Forms.Padding(4)
        Me.dgvCopyList.Name = "dgvCopyList"
        Me.dgvCopyList.Size = New System.Drawing.Size(929, 294)
        Me.dgvCopyList.TabIndex = 0
        '
        'btnAddJobDlg
        '
        Me.btnAddJobDlg.Location = New System.Drawing.Point(16, 32)
        Me.btnAddJobDlg.Name = "btnAddJobDlg"
        Me.btnAddJobDlg.Size = New System.Drawing.Size(185, 64)
        Me.btnAddJobDlg.TabIndex = 5
        Me.btnAddJobDlg.Text = "Copy-Job hinzufügen"
        Me.btnAddJobDlg.UseVisualStyleBackColor = True
        '
        'btnStartCopy
        '
        Me.btnStartCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartCopy.Location = New System.Drawing.Point(760, 32)
        Me.btnStartCopy.Name = "btnStartCopy"
        Me.btnStartCopy.Size = New System.Drawing.Size(185, 64)
        Me.btnStartCopy.TabIndex = 6
        Me.btnStartCopy.Text = "Start Copy-Job(s)"
        Me.btnStartCopy.UseVisualStyleBackColor = True
        '
        'lblPgrInfo
        '
        Me.lblPgrInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPgrInfo.Location = New System.Drawing.Point(214, 9)
        Me.lblPgrInfo.Name = "lblPgrInfo"
        Me.lblPgrInfo.Size = New System.Drawing.Size(731, 20)
        Me.lblPgrInfo.TabIndex = 7
        Me.lblPgrInfo.Text = "--"
        Me.lblPgrInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblInfoShow
        '
        Me.lblInfoShow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfoShow.Location = New System.Drawing.Point(214, 32)
        Me.lblInfoShow.Name = "lblInfoShow"
        Me.lblInfoShow.Size = New System.Drawing.Size(540, 64)
        Me.lblInfoShow.TabIndex = 8
        Me.lblInfoShow.Text = "---"
        '
        'frmFileCopyJob
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(961, 410)
        Me.Controls.Add(Me.lblInfoShow)
        Me.Controls.Add(Me.lblPgrInfo)
        Me.Controls.Add(Me.btnStartCopy)
        Me.Controls.Add(Me.btnAddJobDlg)
        Me.Controls.Add(Me.dgvCopyList)
        Me.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmFileCopyJob"
        Me.Text = "File-Copy-Jobs"
        CType(Me.dgvCopyList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents dgvCopyList As DataGridView
    Friend WithEvents btnAddJobDlg As Button
    Friend WithEvents btnStartCopy As Button
    Friend WithEvents lblPgrInfo As Label
    Friend WithEvents lblInfoShow As Label
End Class
