<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComplete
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
        Me.pComplete = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pComplete.SuspendLayout()
        Me.SuspendLayout()
        '
        'pComplete
        '
        Me.pComplete.Controls.Add(Me.Label1)
        Me.pComplete.Controls.Add(Me.Label2)
        Me.pComplete.Location = New System.Drawing.Point(12, 12)
        Me.pComplete.Name = "pComplete"
        Me.pComplete.Size = New System.Drawing.Size(455, 365)
        Me.pComplete.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DarkGreen
        Me.Label1.Location = New System.Drawing.Point(15, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Setup is complete."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(35, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(405, 120)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "You have answered every question of the interview." & vbCrLf & vbCrLf & _
    "Press 'Save and Exit' to store your settings. You can come back to this interview at any time " & _
    "with the 'Ability Scale Settings' button."
        '
        'frmComplete
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 436)
        Me.ControlBox = False
        Me.Controls.Add(Me.pComplete)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmComplete"
        Me.Text = "Complete"
        Me.pComplete.ResumeLayout(False)
        Me.pComplete.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pComplete As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
