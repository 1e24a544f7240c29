<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicense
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicense))
        Me.pLicense = New System.Windows.Forms.Panel()
        Me.lblSerialNumber = New System.Windows.Forms.Label()
        Me.lblOrganization = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnDeactivate = New System.Windows.Forms.Button()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.lblInfoHeader = New System.Windows.Forms.Label()
        Me.lblHeaderLic = New System.Windows.Forms.Label()
        Me.pLicense.SuspendLayout()
        Me.SuspendLayout()
        '
        'pLicense
        '
        Me.pLicense.Controls.Add(Me.lblSerialNumber)
        Me.pLicense.Controls.Add(Me.lblOrganization)
        Me.pLicense.Controls.Add(Me.lblName)
        Me.pLicense.Controls.Add(Me.Label6)
        Me.pLicense.Controls.Add(Me.btnDeactivate)
        Me.pLicense.Controls.Add(Me.btnRegister)
        Me.pLicense.Controls.Add(Me.lblInfoHeader)
        Me.pLicense.Controls.Add(Me.lblHeaderLic)
        Me.pLicense.Location = New System.Drawing.Point(12, 12)
        Me.pLicense.Name = "pLicense"
        Me.pLicense.Size = New System.Drawing.Size(466, 417)
        Me.pLicense.TabIndex = 53
        '
        'lblSerialNumber
        '
        Me.lblSerialNumber.AutoSize = True
        Me.lblSerialNumber.Location = New System.Drawing.Point(143, 208)
        Me.lblSerialNumber.Name = "lblSerialNumber"
        Me.lblSerialNumber.Size = New System.Drawing.Size(76, 13)
        Me.lblSerialNumber.TabIndex = 14
        Me.lblSerialNumber.Text = "Serial Number:"
        '
        'lblOrganization
        '
        Me.lblOrganization.AutoSize = True
        Me.lblOrganization.Location = New System.Drawing.Point(143, 186)
        Me.lblOrganization.Name = "lblOrganization"
        Me.lblOrganization.Size = New System.Drawing.Size(69, 13)
        Me.lblOrganization.TabIndex = 13
        Me.lblOrganization.Text = "Organization:"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(143, 164)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(38, 13)
        Me.lblName.TabIndex = 12
        Me.lblName.Text = "Name:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(31, 248)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(425, 78)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = resources.GetString("Label6.Text")
        '
        'btnDeactivate
        '
        Me.btnDeactivate.Location = New System.Drawing.Point(246, 363)
        Me.btnDeactivate.Name = "btnDeactivate"
        Me.btnDeactivate.Size = New System.Drawing.Size(131, 44)
        Me.btnDeactivate.TabIndex = 10
        Me.btnDeactivate.Text = "Deactivate License"
        Me.btnDeactivate.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnDeactivate.UseVisualStyleBackColor = True
        '
        'btnRegister
        '
        Me.btnRegister.Location = New System.Drawing.Point(95, 363)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(131, 44)
        Me.btnRegister.TabIndex = 9
        Me.btnRegister.Text = "Register License"
        Me.btnRegister.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'lblInfoHeader
        '
        Me.lblInfoHeader.AutoSize = True
        Me.lblInfoHeader.Location = New System.Drawing.Point(82, 128)
        Me.lblInfoHeader.Name = "lblInfoHeader"
        Me.lblInfoHeader.Size = New System.Drawing.Size(70, 13)
        Me.lblInfoHeader.TabIndex = 8
        Me.lblInfoHeader.Text = "lblInfoHeader"
        '
        'lblHeaderLic
        '
        Me.lblHeaderLic.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblHeaderLic.Font = New System.Drawing.Font("Segoe UI Light", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeaderLic.Location = New System.Drawing.Point(0, 0)
        Me.lblHeaderLic.Name = "lblHeaderLic"
        Me.lblHeaderLic.Size = New System.Drawing.Size(466, 103)
        Me.lblHeaderLic.TabIndex = 4
        Me.lblHeaderLic.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'frmLicense
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 436)
        Me.ControlBox = False
        Me.Controls.Add(Me.pLicense)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLicense"
        Me.Text = "License"
        Me.pLicense.ResumeLayout(False)
        Me.pLicense.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pLicense As System.Windows.Forms.Panel
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblOrganization As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnDeactivate As System.Windows.Forms.Button
    Friend WithEvents btnRegister As System.Windows.Forms.Button
    Friend WithEvents lblInfoHeader As System.Windows.Forms.Label
    Friend WithEvents lblHeaderLic As System.Windows.Forms.Label
End Class
