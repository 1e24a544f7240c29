<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetupInterview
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetupInterview))
        Me.lblFooter = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.navWelcome = New System.Windows.Forms.Label()
        Me.navWeighedItemOptions = New System.Windows.Forms.Label()
        Me.navComplete = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.navLicense = New System.Windows.Forms.Label()
        Me.navHardwareOptions = New System.Windows.Forms.Label()
        Me.pMain = New CustomControls.ShapedPanel()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnSaveExit = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.navRandomWeight = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pbRandomWeight = New System.Windows.Forms.PictureBox()
        Me.pbHardwareOptions = New System.Windows.Forms.PictureBox()
        Me.pbLicense = New System.Windows.Forms.PictureBox()
        Me.pbComplete = New System.Windows.Forms.PictureBox()
        Me.pbWeighedItemOptions = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pbWelcome = New System.Windows.Forms.PictureBox()
        Me.navStoredTares = New System.Windows.Forms.Label()
        Me.pbStoredTares = New System.Windows.Forms.PictureBox()
        Me.navTruckScale = New System.Windows.Forms.Label()
        Me.pbTruckScale = New System.Windows.Forms.PictureBox()
        CType(Me.pbRandomWeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbHardwareOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLicense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWeighedItemOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWelcome, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbStoredTares, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTruckScale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFooter
        '
        Me.lblFooter.AutoSize = True
        Me.lblFooter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFooter.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblFooter.Location = New System.Drawing.Point(229, 451)
        Me.lblFooter.Name = "lblFooter"
        Me.lblFooter.Size = New System.Drawing.Size(45, 13)
        Me.lblFooter.TabIndex = 67
        Me.lblFooter.Text = "Label5"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.ValidateNames = False
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblVersion.Location = New System.Drawing.Point(12, 475)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(242, 44)
        Me.lblVersion.TabIndex = 65
        Me.lblVersion.Text = "Version"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'navWelcome
        '
        Me.navWelcome.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navWelcome.ForeColor = System.Drawing.Color.White
        Me.navWelcome.Location = New System.Drawing.Point(24, 39)
        Me.navWelcome.Name = "navWelcome"
        Me.navWelcome.Size = New System.Drawing.Size(132, 23)
        Me.navWelcome.TabIndex = 62
        Me.navWelcome.Text = "Welcome"
        Me.navWelcome.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'navWeighedItemOptions
        '
        Me.navWeighedItemOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navWeighedItemOptions.ForeColor = System.Drawing.Color.White
        Me.navWeighedItemOptions.Location = New System.Drawing.Point(24, 62)
        Me.navWeighedItemOptions.Name = "navWeighedItemOptions"
        Me.navWeighedItemOptions.Size = New System.Drawing.Size(132, 23)
        Me.navWeighedItemOptions.TabIndex = 63
        Me.navWeighedItemOptions.Text = "Weighed Item Options"
        Me.navWeighedItemOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'navComplete
        '
        Me.navComplete.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navComplete.ForeColor = System.Drawing.Color.White
        Me.navComplete.Location = New System.Drawing.Point(24, 200)
        Me.navComplete.Name = "navComplete"
        Me.navComplete.Size = New System.Drawing.Size(132, 23)
        Me.navComplete.TabIndex = 64
        Me.navComplete.Text = "Interview Complete"
        Me.navComplete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 0
        Me.ToolTip1.AutoPopDelay = 30000
        Me.ToolTip1.ForeColor = System.Drawing.Color.DarkGreen
        Me.ToolTip1.InitialDelay = 250
        Me.ToolTip1.ReshowDelay = 50
        '
        'navLicense
        '
        Me.navLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navLicense.ForeColor = System.Drawing.Color.White
        Me.navLicense.Location = New System.Drawing.Point(24, 177)
        Me.navLicense.Name = "navLicense"
        Me.navLicense.Size = New System.Drawing.Size(132, 23)
        Me.navLicense.TabIndex = 72
        Me.navLicense.Text = "License Options"
        Me.navLicense.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'navHardwareOptions
        '
        Me.navHardwareOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navHardwareOptions.ForeColor = System.Drawing.Color.White
        Me.navHardwareOptions.Location = New System.Drawing.Point(24, 85)
        Me.navHardwareOptions.Name = "navHardwareOptions"
        Me.navHardwareOptions.Size = New System.Drawing.Size(132, 23)
        Me.navHardwareOptions.TabIndex = 73
        Me.navHardwareOptions.Text = "Hardware Options"
        Me.navHardwareOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pMain
        '
        Me.pMain.BackColor = System.Drawing.Color.White
        Me.pMain.BorderColor = System.Drawing.Color.White
        Me.pMain.Edge = 50
        Me.pMain.Location = New System.Drawing.Point(174, -1)
        Me.pMain.Name = "pMain"
        Me.pMain.Size = New System.Drawing.Size(497, 449)
        Me.pMain.TabIndex = 61
        '
        'btnNext
        '
        Me.btnNext.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNext.Location = New System.Drawing.Point(421, 455)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(98, 45)
        Me.btnNext.TabIndex = 5
        Me.btnNext.Text = "Next"
        Me.btnNext.UseVisualStyleBackColor = False
        '
        'btnSaveExit
        '
        Me.btnSaveExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnSaveExit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSaveExit.Location = New System.Drawing.Point(553, 455)
        Me.btnSaveExit.Name = "btnSaveExit"
        Me.btnSaveExit.Size = New System.Drawing.Size(100, 45)
        Me.btnSaveExit.TabIndex = 6
        Me.btnSaveExit.Text = "Save and Exit"
        Me.btnSaveExit.UseVisualStyleBackColor = False
        '
        'btnBack
        '
        Me.btnBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBack.Location = New System.Drawing.Point(317, 455)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(98, 45)
        Me.btnBack.TabIndex = 4
        Me.btnBack.Text = "Back"
        Me.btnBack.UseVisualStyleBackColor = False
        '
        'navRandomWeight
        '
        Me.navRandomWeight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navRandomWeight.ForeColor = System.Drawing.Color.White
        Me.navRandomWeight.Location = New System.Drawing.Point(24, 108)
        Me.navRandomWeight.Name = "navRandomWeight"
        Me.navRandomWeight.Size = New System.Drawing.Size(144, 23)
        Me.navRandomWeight.TabIndex = 75
        Me.navRandomWeight.Text = "Random Weight Options"
        Me.navRandomWeight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbRandomWeight
        '
        Me.pbRandomWeight.ImageLocation = ""
        Me.pbRandomWeight.Location = New System.Drawing.Point(1, 108)
        Me.pbRandomWeight.Name = "pbRandomWeight"
        Me.pbRandomWeight.Padding = New System.Windows.Forms.Padding(5)
        Me.pbRandomWeight.Size = New System.Drawing.Size(23, 23)
        Me.pbRandomWeight.TabIndex = 76
        Me.pbRandomWeight.TabStop = False
        '
        'pbHardwareOptions
        '
        Me.pbHardwareOptions.ImageLocation = ""
        Me.pbHardwareOptions.Location = New System.Drawing.Point(1, 85)
        Me.pbHardwareOptions.Name = "pbHardwareOptions"
        Me.pbHardwareOptions.Padding = New System.Windows.Forms.Padding(5)
        Me.pbHardwareOptions.Size = New System.Drawing.Size(23, 23)
        Me.pbHardwareOptions.TabIndex = 74
        Me.pbHardwareOptions.TabStop = False
        '
        'pbLicense
        '
        Me.pbLicense.ImageLocation = ""
        Me.pbLicense.Location = New System.Drawing.Point(1, 177)
        Me.pbLicense.Name = "pbLicense"
        Me.pbLicense.Padding = New System.Windows.Forms.Padding(5)
        Me.pbLicense.Size = New System.Drawing.Size(23, 23)
        Me.pbLicense.TabIndex = 71
        Me.pbLicense.TabStop = False
        '
        'pbComplete
        '
        Me.pbComplete.ImageLocation = ""
        Me.pbComplete.Location = New System.Drawing.Point(1, 200)
        Me.pbComplete.Name = "pbComplete"
        Me.pbComplete.Padding = New System.Windows.Forms.Padding(5)
        Me.pbComplete.Size = New System.Drawing.Size(23, 23)
        Me.pbComplete.TabIndex = 70
        Me.pbComplete.TabStop = False
        '
        'pbWeighedItemOptions
        '
        Me.pbWeighedItemOptions.ImageLocation = ""
        Me.pbWeighedItemOptions.Location = New System.Drawing.Point(1, 62)
        Me.pbWeighedItemOptions.Name = "pbWeighedItemOptions"
        Me.pbWeighedItemOptions.Padding = New System.Windows.Forms.Padding(5)
        Me.pbWeighedItemOptions.Size = New System.Drawing.Size(23, 23)
        Me.pbWeighedItemOptions.TabIndex = 69
        Me.pbWeighedItemOptions.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Footer
        Me.PictureBox1.Location = New System.Drawing.Point(1, 451)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(106, 30)
        Me.PictureBox1.TabIndex = 66
        Me.PictureBox1.TabStop = False
        '
        'pbWelcome
        '
        Me.pbWelcome.ImageLocation = ""
        Me.pbWelcome.Location = New System.Drawing.Point(1, 39)
        Me.pbWelcome.Name = "pbWelcome"
        Me.pbWelcome.Padding = New System.Windows.Forms.Padding(5)
        Me.pbWelcome.Size = New System.Drawing.Size(23, 23)
        Me.pbWelcome.TabIndex = 68
        Me.pbWelcome.TabStop = False
        '
        'navStoredTares
        '
        Me.navStoredTares.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navStoredTares.ForeColor = System.Drawing.Color.White
        Me.navStoredTares.Location = New System.Drawing.Point(24, 154)
        Me.navStoredTares.Name = "navStoredTares"
        Me.navStoredTares.Size = New System.Drawing.Size(132, 23)
        Me.navStoredTares.TabIndex = 78
        Me.navStoredTares.Text = "Stored Tares"
        Me.navStoredTares.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbStoredTares
        '
        Me.pbStoredTares.ImageLocation = ""
        Me.pbStoredTares.Location = New System.Drawing.Point(1, 154)
        Me.pbStoredTares.Name = "pbStoredTares"
        Me.pbStoredTares.Padding = New System.Windows.Forms.Padding(5)
        Me.pbStoredTares.Size = New System.Drawing.Size(23, 23)
        Me.pbStoredTares.TabIndex = 77
        Me.pbStoredTares.TabStop = False
        '
        'navTruckScale
        '
        Me.navTruckScale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.navTruckScale.ForeColor = System.Drawing.Color.White
        Me.navTruckScale.Location = New System.Drawing.Point(24, 131)
        Me.navTruckScale.Name = "navTruckScale"
        Me.navTruckScale.Size = New System.Drawing.Size(132, 23)
        Me.navTruckScale.TabIndex = 80
        Me.navTruckScale.Text = "Truck Scale Features"
        Me.navTruckScale.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbTruckScale
        '
        Me.pbTruckScale.ImageLocation = ""
        Me.pbTruckScale.Location = New System.Drawing.Point(1, 131)
        Me.pbTruckScale.Name = "pbTruckScale"
        Me.pbTruckScale.Padding = New System.Windows.Forms.Padding(5)
        Me.pbTruckScale.Size = New System.Drawing.Size(23, 23)
        Me.pbTruckScale.TabIndex = 79
        Me.pbTruckScale.TabStop = False
        '
        'frmSetupInterview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.DarkGreen
        Me.ClientSize = New System.Drawing.Size(671, 521)
        Me.ControlBox = False
        Me.Controls.Add(Me.navTruckScale)
        Me.Controls.Add(Me.pbTruckScale)
        Me.Controls.Add(Me.navStoredTares)
        Me.Controls.Add(Me.pbStoredTares)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.pbRandomWeight)
        Me.Controls.Add(Me.navRandomWeight)
        Me.Controls.Add(Me.btnSaveExit)
        Me.Controls.Add(Me.pbHardwareOptions)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.navHardwareOptions)
        Me.Controls.Add(Me.navLicense)
        Me.Controls.Add(Me.pbLicense)
        Me.Controls.Add(Me.pbComplete)
        Me.Controls.Add(Me.pMain)
        Me.Controls.Add(Me.lblFooter)
        Me.Controls.Add(Me.pbWeighedItemOptions)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.pbWelcome)
        Me.Controls.Add(Me.navWelcome)
        Me.Controls.Add(Me.navWeighedItemOptions)
        Me.Controls.Add(Me.navComplete)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetupInterview"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GarvoMex:: Setup Interview"
        CType(Me.pbRandomWeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbHardwareOptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbLicense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWeighedItemOptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbWelcome, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbStoredTares, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTruckScale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnSaveExit As System.Windows.Forms.Button
    Friend WithEvents pbComplete As System.Windows.Forms.PictureBox
    Friend WithEvents pMain As CustomControls.ShapedPanel
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents lblFooter As System.Windows.Forms.Label
    Friend WithEvents pbWeighedItemOptions As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents pbWelcome As System.Windows.Forms.PictureBox
    Friend WithEvents navWelcome As System.Windows.Forms.Label
    Friend WithEvents navWeighedItemOptions As System.Windows.Forms.Label
    Friend WithEvents navComplete As System.Windows.Forms.Label
    Friend WithEvents pbLicense As System.Windows.Forms.PictureBox
    Friend WithEvents navLicense As System.Windows.Forms.Label
    Friend WithEvents pbHardwareOptions As System.Windows.Forms.PictureBox
    Friend WithEvents navHardwareOptions As System.Windows.Forms.Label
    Friend WithEvents pbRandomWeight As System.Windows.Forms.PictureBox
    Friend WithEvents navRandomWeight As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents navStoredTares As System.Windows.Forms.Label
    Friend WithEvents pbStoredTares As System.Windows.Forms.PictureBox
    Friend WithEvents navTruckScale As System.Windows.Forms.Label
    Friend WithEvents pbTruckScale As System.Windows.Forms.PictureBox
End Class
