<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLic
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtLicOnName = New System.Windows.Forms.TextBox()
        Me.txtLicExpiryDate = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLicCode = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnCreateLicCode = New System.Windows.Forms.Button()
        Me.txtLicFunction = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtLicOnName
        '
        Me.txtLicOnName.Location = New System.Drawing.Point(125, 29)
        Me.txtLicOnName.Name = "txtLicOnName"
        Me.txtLicOnName.Size = New System.Drawing.Size(260, 20)
        Me.txtLicOnName.TabIndex = 0
        '
        'txtLicExpiryDate
        '
        Me.txtLicExpiryDate.Location = New System.Drawing.Point(125, 86)
        Me.txtLicExpiryDate.Name = "txtLicExpiryDate"
        Me.txtLicExpiryDate.Size = New System.Drawing.Size(260, 20)
        Me.txtLicExpiryDate.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "LicOnName:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 86)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "LicExpiryDate:"
        '
        'txtLicCode
        '
        Me.txtLicCode.Location = New System.Drawing.Point(125, 166)
        Me.txtLicCode.Name = "txtLicCode"
        Me.txtLicCode.Size = New System.Drawing.Size(260, 20)
        Me.txtLicCode.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 166)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "LicCode:"
        '
        'btnCreateLicCode
        '
        Me.btnCreateLicCode.Location = New System.Drawing.Point(125, 112)
        Me.btnCreateLicCode.Name = "btnCreateLicCode"
        Me.btnCreateLicCode.Size = New System.Drawing.Size(260, 23)
        Me.btnCreateLicCode.TabIndex = 3
        Me.btnCreateLicCode.Text = "LicCode erstellen"
        Me.btnCreateLicCode.UseVisualStyleBackColor = True
        '
        'txtLicFunction
        '
        Me.txtLicFunction.Location = New System.Drawing.Point(125, 55)
        Me.txtLicFunction.Name = "txtLicFunction"
        Me.txtLicFunction.Size = New System.Drawing.Size(260, 20)
        Me.txtLicFunction.TabIndex = 1
        Me.txtLicFunction.Text = "PRIVABEX-WebForm"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "LicFunction"
        '
        'frmLic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 259)
        Me.Controls.Add(Me.btnCreateLicCode)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtLicExpiryDate)
        Me.Controls.Add(Me.txtLicCode)
        Me.Controls.Add(Me.txtLicFunction)
        Me.Controls.Add(Me.txtLicOnName)
        Me.Name = "frmLic"
        Me.Text = "frmLic"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLicOnName As System.Windows.Forms.TextBox
    Friend WithEvents txtLicExpiryDate As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLicCode As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnCreateLicCode As System.Windows.Forms.Button
    Friend WithEvents txtLicFunction As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
