<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWelcome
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWelcome))
        Me.pWelcome = New System.Windows.Forms.Panel()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pWelcome.SuspendLayout()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pWelcome
        '
        Me.pWelcome.Controls.Add(Me.PictureBox15)
        Me.pWelcome.Controls.Add(Me.Label3)
        Me.pWelcome.Controls.Add(Me.Label1)
        Me.pWelcome.Controls.Add(Me.Label2)
        Me.pWelcome.Location = New System.Drawing.Point(12, 12)
        Me.pWelcome.Name = "pWelcome"
        Me.pWelcome.Size = New System.Drawing.Size(455, 365)
        Me.pWelcome.TabIndex = 38
        '
        'PictureBox15
        '
        Me.PictureBox15.Image = My.Resources.Resources.QB_Check_I
        Me.PictureBox15.ImageLocation = ""
        Me.PictureBox15.Location = New System.Drawing.Point(38, 279)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Padding = New System.Windows.Forms.Padding(5)
        Me.PictureBox15.Size = New System.Drawing.Size(23, 23)
        Me.PictureBox15.TabIndex = 23
        Me.PictureBox15.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(62, 278)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(314, 40)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "During the interview, you will see these 'Information Tooltips'.  Just hover your " & _
    "mouse over these icons to get more information."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DarkGreen
        Me.Label1.Location = New System.Drawing.Point(15, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(341, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Thank you for purchasing GarvoMex©.  "
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(35, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(405, 224)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = resources.GetString("Label2.Text")
        '
        'frmWelcome
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 436)
        Me.ControlBox = False
        Me.Controls.Add(Me.pWelcome)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWelcome"
        Me.Text = "Welcome"
        Me.pWelcome.ResumeLayout(False)
        Me.pWelcome.PerformLayout()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pWelcome As System.Windows.Forms.Panel
    Friend WithEvents PictureBox15 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
