<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHardwareOptions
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
        Me.cbSerialPort = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cbScaleStandard = New System.Windows.Forms.ComboBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.btnEditSerialSettings = New System.Windows.Forms.Button()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblScaleCapacity = New System.Windows.Forms.Label()
        Me.lblScaleAccuracy = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtScaleCapacity = New System.Windows.Forms.TextBox()
        Me.txtScaleAccuracy = New System.Windows.Forms.TextBox()
        Me.cmbScaleUoM = New System.Windows.Forms.ComboBox()
        Me.lblScaleUoM = New System.Windows.Forms.Label()
        Me.lblScaleAccuracyExample = New System.Windows.Forms.Label()
        Me.lblScaleCapacityExample = New System.Windows.Forms.Label()
        Me.btnApplySettings = New System.Windows.Forms.Button()
        Me.lblScaleTypeMessage = New System.Windows.Forms.Label()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbSerialPort
        '
        Me.cbSerialPort.FormattingEnabled = True
        Me.cbSerialPort.Location = New System.Drawing.Point(142, 55)
        Me.cbSerialPort.Name = "cbSerialPort"
        Me.cbSerialPort.Size = New System.Drawing.Size(96, 21)
        Me.cbSerialPort.TabIndex = 53
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(63, 63)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(58, 13)
        Me.Label15.TabIndex = 52
        Me.Label15.Text = "Serial Port:"
        '
        'lblBaudRate
        '
        Me.lblBaudRate.AutoSize = True
        Me.lblBaudRate.Location = New System.Drawing.Point(165, 141)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(65, 13)
        Me.lblBaudRate.TabIndex = 51
        Me.lblBaudRate.Text = "lblBaudRate"
        '
        'lblStopBits
        '
        Me.lblStopBits.AutoSize = True
        Me.lblStopBits.Location = New System.Drawing.Point(165, 195)
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Size = New System.Drawing.Size(56, 13)
        Me.lblStopBits.TabIndex = 50
        Me.lblStopBits.Text = "lblStopBits"
        '
        'lblParity
        '
        Me.lblParity.AutoSize = True
        Me.lblParity.Location = New System.Drawing.Point(165, 177)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(43, 13)
        Me.lblParity.TabIndex = 49
        Me.lblParity.Text = "lblParity"
        '
        'lblDataBits
        '
        Me.lblDataBits.AutoSize = True
        Me.lblDataBits.Location = New System.Drawing.Point(165, 159)
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Size = New System.Drawing.Size(57, 13)
        Me.lblDataBits.TabIndex = 48
        Me.lblDataBits.Text = "lblDataBits"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(104, 195)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(52, 13)
        Me.Label14.TabIndex = 47
        Me.Label14.Text = "Stop Bits:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(120, 177)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(36, 13)
        Me.Label13.TabIndex = 46
        Me.Label13.Text = "Parity:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(103, 159)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(53, 13)
        Me.Label11.TabIndex = 45
        Me.Label11.Text = "Data Bits:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(95, 141)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(61, 13)
        Me.Label10.TabIndex = 44
        Me.Label10.Text = "Baud Rate:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(57, 85)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 13)
        Me.Label8.TabIndex = 43
        Me.Label8.Text = "Scale Type:"
        '
        'cbScaleStandard
        '
        Me.cbScaleStandard.FormattingEnabled = True
        Me.cbScaleStandard.Location = New System.Drawing.Point(142, 82)
        Me.cbScaleStandard.Name = "cbScaleStandard"
        Me.cbScaleStandard.Size = New System.Drawing.Size(177, 21)
        Me.cbScaleStandard.TabIndex = 42
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = Global.GarvoMex.My.Resources.Resources.QB_Check_I
        Me.PictureBox2.ImageLocation = ""
        Me.PictureBox2.Location = New System.Drawing.Point(197, 9)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Padding = New System.Windows.Forms.Padding(5)
        Me.PictureBox2.Size = New System.Drawing.Size(23, 23)
        Me.PictureBox2.TabIndex = 40
        Me.PictureBox2.TabStop = False
        '
        'btnEditSerialSettings
        '
        Me.btnEditSerialSettings.Location = New System.Drawing.Point(81, 222)
        Me.btnEditSerialSettings.Name = "btnEditSerialSettings"
        Me.btnEditSerialSettings.Size = New System.Drawing.Size(52, 40)
        Me.btnEditSerialSettings.TabIndex = 39
        Me.btnEditSerialSettings.Text = "Edit"
        Me.btnEditSerialSettings.UseVisualStyleBackColor = True
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(139, 222)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(124, 37)
        Me.Label37.TabIndex = 41
        Me.Label37.Text = "Recommended for Advanced Users only."
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblHeader.Location = New System.Drawing.Point(12, 9)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(179, 16)
        Me.lblHeader.TabIndex = 54
        Me.lblHeader.Text = "Scale Hardware Settings"
        '
        'lblScaleCapacity
        '
        Me.lblScaleCapacity.AutoSize = True
        Me.lblScaleCapacity.Location = New System.Drawing.Point(28, 331)
        Me.lblScaleCapacity.Name = "lblScaleCapacity"
        Me.lblScaleCapacity.Size = New System.Drawing.Size(101, 13)
        Me.lblScaleCapacity.TabIndex = 55
        Me.lblScaleCapacity.Text = "Scale Max Capacity"
        '
        'lblScaleAccuracy
        '
        Me.lblScaleAccuracy.AutoSize = True
        Me.lblScaleAccuracy.Location = New System.Drawing.Point(77, 357)
        Me.lblScaleAccuracy.Name = "lblScaleAccuracy"
        Me.lblScaleAccuracy.Size = New System.Drawing.Size(52, 13)
        Me.lblScaleAccuracy.TabIndex = 56
        Me.lblScaleAccuracy.Text = "Accuracy"
        '
        'txtScaleCapacity
        '
        Me.txtScaleCapacity.Location = New System.Drawing.Point(142, 328)
        Me.txtScaleCapacity.Name = "txtScaleCapacity"
        Me.txtScaleCapacity.Size = New System.Drawing.Size(69, 20)
        Me.txtScaleCapacity.TabIndex = 57
        '
        'txtScaleAccuracy
        '
        Me.txtScaleAccuracy.Location = New System.Drawing.Point(142, 354)
        Me.txtScaleAccuracy.Name = "txtScaleAccuracy"
        Me.txtScaleAccuracy.Size = New System.Drawing.Size(69, 20)
        Me.txtScaleAccuracy.TabIndex = 58
        '
        'cmbScaleUoM
        '
        Me.cmbScaleUoM.FormattingEnabled = True
        Me.cmbScaleUoM.Items.AddRange(New Object() {"lb", "oz", "kg", "g"})
        Me.cmbScaleUoM.Location = New System.Drawing.Point(142, 381)
        Me.cmbScaleUoM.Name = "cmbScaleUoM"
        Me.cmbScaleUoM.Size = New System.Drawing.Size(69, 21)
        Me.cmbScaleUoM.TabIndex = 59
        '
        'lblScaleUoM
        '
        Me.lblScaleUoM.AutoSize = True
        Me.lblScaleUoM.Location = New System.Drawing.Point(69, 384)
        Me.lblScaleUoM.Name = "lblScaleUoM"
        Me.lblScaleUoM.Size = New System.Drawing.Size(60, 13)
        Me.lblScaleUoM.TabIndex = 60
        Me.lblScaleUoM.Text = "Scale UoM"
        '
        'lblScaleAccuracyExample
        '
        Me.lblScaleAccuracyExample.AutoSize = True
        Me.lblScaleAccuracyExample.Location = New System.Drawing.Point(257, 357)
        Me.lblScaleAccuracyExample.Name = "lblScaleAccuracyExample"
        Me.lblScaleAccuracyExample.Size = New System.Drawing.Size(46, 13)
        Me.lblScaleAccuracyExample.TabIndex = 61
        Me.lblScaleAccuracyExample.Text = "eg. 0.01"
        '
        'lblScaleCapacityExample
        '
        Me.lblScaleCapacityExample.AutoSize = True
        Me.lblScaleCapacityExample.Location = New System.Drawing.Point(257, 331)
        Me.lblScaleCapacityExample.Name = "lblScaleCapacityExample"
        Me.lblScaleCapacityExample.Size = New System.Drawing.Size(37, 13)
        Me.lblScaleCapacityExample.TabIndex = 62
        Me.lblScaleCapacityExample.Text = "eg. 30"
        '
        'btnApplySettings
        '
        Me.btnApplySettings.Location = New System.Drawing.Point(115, 273)
        Me.btnApplySettings.Name = "btnApplySettings"
        Me.btnApplySettings.Size = New System.Drawing.Size(115, 23)
        Me.btnApplySettings.TabIndex = 63
        Me.btnApplySettings.Text = "Apply Settings"
        Me.btnApplySettings.UseVisualStyleBackColor = True
        '
        'lblScaleTypeMessage
        '
        Me.lblScaleTypeMessage.ForeColor = System.Drawing.Color.Maroon
        Me.lblScaleTypeMessage.Location = New System.Drawing.Point(12, 110)
        Me.lblScaleTypeMessage.Name = "lblScaleTypeMessage"
        Me.lblScaleTypeMessage.Size = New System.Drawing.Size(358, 21)
        Me.lblScaleTypeMessage.TabIndex = 64
        Me.lblScaleTypeMessage.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmHardwareOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(382, 414)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblScaleTypeMessage)
        Me.Controls.Add(Me.btnApplySettings)
        Me.Controls.Add(Me.lblScaleCapacityExample)
        Me.Controls.Add(Me.lblScaleAccuracyExample)
        Me.Controls.Add(Me.lblScaleUoM)
        Me.Controls.Add(Me.cmbScaleUoM)
        Me.Controls.Add(Me.txtScaleAccuracy)
        Me.Controls.Add(Me.txtScaleCapacity)
        Me.Controls.Add(Me.lblScaleAccuracy)
        Me.Controls.Add(Me.lblScaleCapacity)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.cbSerialPort)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.lblStopBits)
        Me.Controls.Add(Me.lblParity)
        Me.Controls.Add(Me.lblDataBits)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cbScaleStandard)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.btnEditSerialSettings)
        Me.Controls.Add(Me.Label37)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHardwareOptions"
        Me.Text = "HardwareOptions"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbSerialPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbScaleStandard As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnEditSerialSettings As System.Windows.Forms.Button
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblScaleCapacity As System.Windows.Forms.Label
    Friend WithEvents lblScaleAccuracy As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtScaleCapacity As System.Windows.Forms.TextBox
    Friend WithEvents txtScaleAccuracy As System.Windows.Forms.TextBox
    Friend WithEvents cmbScaleUoM As System.Windows.Forms.ComboBox
    Friend WithEvents lblScaleUoM As System.Windows.Forms.Label
    Friend WithEvents lblScaleAccuracyExample As System.Windows.Forms.Label
    Friend WithEvents lblScaleCapacityExample As System.Windows.Forms.Label
    Friend WithEvents btnApplySettings As System.Windows.Forms.Button
    Friend WithEvents lblScaleTypeMessage As System.Windows.Forms.Label
End Class
