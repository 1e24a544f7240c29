<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPromptTare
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
        Me.ShapedPanel1 = New CustomControls.ShapedPanel()
        Me.cmbTareValues = New System.Windows.Forms.ComboBox()
        Me.lblPromptTare = New System.Windows.Forms.Label()
        Me.btnUseTare = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ShapedPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShapedPanel1
        '
        Me.ShapedPanel1.BackColor = System.Drawing.Color.White
        Me.ShapedPanel1.BorderColor = System.Drawing.Color.White
        Me.ShapedPanel1.Controls.Add(Me.cmbTareValues)
        Me.ShapedPanel1.Controls.Add(Me.lblPromptTare)
        Me.ShapedPanel1.Controls.Add(Me.btnUseTare)
        Me.ShapedPanel1.Controls.Add(Me.btnCancel)
        Me.ShapedPanel1.Edge = 50
        Me.ShapedPanel1.Location = New System.Drawing.Point(34, 0)
        Me.ShapedPanel1.Name = "ShapedPanel1"
        Me.ShapedPanel1.Size = New System.Drawing.Size(290, 150)
        Me.ShapedPanel1.TabIndex = 5
        '
        'cmbTareValues
        '
        Me.cmbTareValues.FormattingEnabled = True
        Me.cmbTareValues.Location = New System.Drawing.Point(52, 53)
        Me.cmbTareValues.Name = "cmbTareValues"
        Me.cmbTareValues.Size = New System.Drawing.Size(190, 21)
        Me.cmbTareValues.TabIndex = 0
        '
        'lblPromptTare
        '
        Me.lblPromptTare.AutoSize = True
        Me.lblPromptTare.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromptTare.Location = New System.Drawing.Point(29, 19)
        Me.lblPromptTare.Name = "lblPromptTare"
        Me.lblPromptTare.Size = New System.Drawing.Size(160, 13)
        Me.lblPromptTare.TabIndex = 3
        Me.lblPromptTare.Text = "Select a Tare For The Item"
        '
        'btnUseTare
        '
        Me.btnUseTare.Location = New System.Drawing.Point(198, 116)
        Me.btnUseTare.Name = "btnUseTare"
        Me.btnUseTare.Size = New System.Drawing.Size(75, 23)
        Me.btnUseTare.TabIndex = 1
        Me.btnUseTare.Text = "Use"
        Me.btnUseTare.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(101, 116)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmPromptTare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkGreen
        Me.ClientSize = New System.Drawing.Size(322, 149)
        Me.ControlBox = False
        Me.Controls.Add(Me.ShapedPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPromptTare"
        Me.Text = "Select a Tare"
        Me.ShapedPanel1.ResumeLayout(False)
        Me.ShapedPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ShapedPanel1 As CustomControls.ShapedPanel
    Friend WithEvents cmbTareValues As System.Windows.Forms.ComboBox
    Friend WithEvents lblPromptTare As System.Windows.Forms.Label
    Friend WithEvents btnUseTare As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
