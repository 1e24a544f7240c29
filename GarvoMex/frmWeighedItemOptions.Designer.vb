<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWeighedItemOptions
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
        Me.ChangePOSTip = New System.Windows.Forms.PictureBox()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblAssumeDecimalLocation = New System.Windows.Forms.Label()
        Me.txtAssumeDecimalLocation = New System.Windows.Forms.TextBox()
        Me.chkAssumeDecimal = New System.Windows.Forms.CheckBox()
        Me.ckPromptTare = New System.Windows.Forms.CheckBox()
        Me.chkRecordTareInDesc = New System.Windows.Forms.CheckBox()
        Me.ckEnableIntegratedScale = New System.Windows.Forms.CheckBox()
        Me.cbAction = New System.Windows.Forms.ComboBox()
        Me.lblAction = New System.Windows.Forms.Label()
        Me.ckQuantityDiscount = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtTare = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbSearchField = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtSearchText = New System.Windows.Forms.TextBox()
        Me.cbUOM = New System.Windows.Forms.ComboBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.ckAllowManualTare = New System.Windows.Forms.CheckBox()
        Me.chkEnableDiscoScaleMode = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDecimalPlaces = New System.Windows.Forms.TextBox()
        CType(Me.ChangePOSTip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ChangePOSTip
        '
        Me.ChangePOSTip.Image = My.Resources.Resources.QB_Check_I
        Me.ChangePOSTip.ImageLocation = ""
        Me.ChangePOSTip.Location = New System.Drawing.Point(193, 8)
        Me.ChangePOSTip.Name = "ChangePOSTip"
        Me.ChangePOSTip.Padding = New System.Windows.Forms.Padding(5)
        Me.ChangePOSTip.Size = New System.Drawing.Size(23, 23)
        Me.ChangePOSTip.TabIndex = 19
        Me.ChangePOSTip.TabStop = False
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblHeader.Location = New System.Drawing.Point(12, 8)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(160, 16)
        Me.lblHeader.TabIndex = 57
        Me.lblHeader.Text = "Weighed Item Options"
        '
        'lblAssumeDecimalLocation
        '
        Me.lblAssumeDecimalLocation.AutoSize = True
        Me.lblAssumeDecimalLocation.Location = New System.Drawing.Point(74, 302)
        Me.lblAssumeDecimalLocation.Name = "lblAssumeDecimalLocation"
        Me.lblAssumeDecimalLocation.Size = New System.Drawing.Size(96, 13)
        Me.lblAssumeDecimalLocation.TabIndex = 74
        Me.lblAssumeDecimalLocation.Text = "Number to Assume"
        '
        'txtAssumeDecimalLocation
        '
        Me.txtAssumeDecimalLocation.Location = New System.Drawing.Point(179, 299)
        Me.txtAssumeDecimalLocation.Name = "txtAssumeDecimalLocation"
        Me.txtAssumeDecimalLocation.Size = New System.Drawing.Size(51, 20)
        Me.txtAssumeDecimalLocation.TabIndex = 73
        '
        'chkAssumeDecimal
        '
        Me.chkAssumeDecimal.AutoSize = True
        Me.chkAssumeDecimal.Location = New System.Drawing.Point(65, 279)
        Me.chkAssumeDecimal.Name = "chkAssumeDecimal"
        Me.chkAssumeDecimal.Size = New System.Drawing.Size(193, 17)
        Me.chkAssumeDecimal.TabIndex = 72
        Me.chkAssumeDecimal.Text = "Assume Number Of Decimal Places"
        Me.chkAssumeDecimal.UseVisualStyleBackColor = True
        '
        'ckPromptTare
        '
        Me.ckPromptTare.AutoSize = True
        Me.ckPromptTare.Location = New System.Drawing.Point(32, 234)
        Me.ckPromptTare.Name = "ckPromptTare"
        Me.ckPromptTare.Size = New System.Drawing.Size(217, 17)
        Me.ckPromptTare.TabIndex = 71
        Me.ckPromptTare.Text = "Prompt For Tare on Each Weighted Item"
        Me.ckPromptTare.UseVisualStyleBackColor = True
        '
        'chkRecordTareInDesc
        '
        Me.chkRecordTareInDesc.AutoSize = True
        Me.chkRecordTareInDesc.Location = New System.Drawing.Point(32, 211)
        Me.chkRecordTareInDesc.Name = "chkRecordTareInDesc"
        Me.chkRecordTareInDesc.Size = New System.Drawing.Size(154, 17)
        Me.chkRecordTareInDesc.TabIndex = 70
        Me.chkRecordTareInDesc.Text = "Record Tare In Description"
        Me.chkRecordTareInDesc.UseVisualStyleBackColor = True
        '
        'ckEnableIntegratedScale
        '
        Me.ckEnableIntegratedScale.AutoSize = True
        Me.ckEnableIntegratedScale.Location = New System.Drawing.Point(32, 34)
        Me.ckEnableIntegratedScale.Name = "ckEnableIntegratedScale"
        Me.ckEnableIntegratedScale.Size = New System.Drawing.Size(184, 17)
        Me.ckEnableIntegratedScale.TabIndex = 69
        Me.ckEnableIntegratedScale.Text = "Enable Integrated Scale Features"
        Me.ckEnableIntegratedScale.UseVisualStyleBackColor = True
        '
        'cbAction
        '
        Me.cbAction.FormattingEnabled = True
        Me.cbAction.Location = New System.Drawing.Point(119, 368)
        Me.cbAction.Name = "cbAction"
        Me.cbAction.Size = New System.Drawing.Size(121, 21)
        Me.cbAction.TabIndex = 68
        '
        'lblAction
        '
        Me.lblAction.AutoSize = True
        Me.lblAction.Location = New System.Drawing.Point(74, 339)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.Size = New System.Drawing.Size(228, 26)
        Me.lblAction.TabIndex = 67
        Me.lblAction.Text = "Action when quantity on scale exactly matches" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the cutoff between Units of Measure:"
        '
        'ckQuantityDiscount
        '
        Me.ckQuantityDiscount.AutoSize = True
        Me.ckQuantityDiscount.Location = New System.Drawing.Point(32, 319)
        Me.ckQuantityDiscount.Name = "ckQuantityDiscount"
        Me.ckQuantityDiscount.Size = New System.Drawing.Size(154, 17)
        Me.ckQuantityDiscount.TabIndex = 58
        Me.ckQuantityDiscount.Text = "Enable Quantity Discounts:"
        Me.ckQuantityDiscount.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(79, 137)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(97, 13)
        Me.Label9.TabIndex = 65
        Me.Label9.Text = "Global Tare to use:"
        '
        'txtTare
        '
        Me.txtTare.Location = New System.Drawing.Point(183, 134)
        Me.txtTare.Name = "txtTare"
        Me.txtTare.Size = New System.Drawing.Size(151, 20)
        Me.txtTare.TabIndex = 66
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(59, 110)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(117, 13)
        Me.Label5.TabIndex = 64
        Me.Label5.Text = "Unit of Measure to use:"
        '
        'cbSearchField
        '
        Me.cbSearchField.FormattingEnabled = True
        Me.cbSearchField.Location = New System.Drawing.Point(182, 54)
        Me.cbSearchField.Name = "cbSearchField"
        Me.cbSearchField.Size = New System.Drawing.Size(152, 21)
        Me.cbSearchField.TabIndex = 59
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(107, 57)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(69, 13)
        Me.Label36.TabIndex = 61
        Me.Label36.Text = "Search Field:"
        '
        'txtSearchText
        '
        Me.txtSearchText.Location = New System.Drawing.Point(182, 81)
        Me.txtSearchText.Name = "txtSearchText"
        Me.txtSearchText.Size = New System.Drawing.Size(152, 20)
        Me.txtSearchText.TabIndex = 60
        '
        'cbUOM
        '
        Me.cbUOM.FormattingEnabled = True
        Me.cbUOM.Location = New System.Drawing.Point(182, 107)
        Me.cbUOM.Name = "cbUOM"
        Me.cbUOM.Size = New System.Drawing.Size(152, 21)
        Me.cbUOM.TabIndex = 63
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(108, 84)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(68, 13)
        Me.Label39.TabIndex = 62
        Me.Label39.Text = "Search Text:"
        '
        'ckAllowManualTare
        '
        Me.ckAllowManualTare.AutoSize = True
        Me.ckAllowManualTare.Location = New System.Drawing.Point(65, 257)
        Me.ckAllowManualTare.Name = "ckAllowManualTare"
        Me.ckAllowManualTare.Size = New System.Drawing.Size(160, 17)
        Me.ckAllowManualTare.TabIndex = 75
        Me.ckAllowManualTare.Text = "Allow Manual Entry Of Tares"
        Me.ckAllowManualTare.UseVisualStyleBackColor = True
        '
        'chkEnableDiscoScaleMode
        '
        Me.chkEnableDiscoScaleMode.AutoSize = True
        Me.chkEnableDiscoScaleMode.Location = New System.Drawing.Point(32, 188)
        Me.chkEnableDiscoScaleMode.Name = "chkEnableDiscoScaleMode"
        Me.chkEnableDiscoScaleMode.Size = New System.Drawing.Size(280, 17)
        Me.chkEnableDiscoScaleMode.TabIndex = 76
        Me.chkEnableDiscoScaleMode.Text = "Allow user to enter weight when scale doesnt respond"
        Me.chkEnableDiscoScaleMode.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(89, 164)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 77
        Me.Label1.Text = "Decimal Places:"
        Me.Label1.Visible = False
        '
        'txtDecimalPlaces
        '
        Me.txtDecimalPlaces.Location = New System.Drawing.Point(182, 160)
        Me.txtDecimalPlaces.Name = "txtDecimalPlaces"
        Me.txtDecimalPlaces.Size = New System.Drawing.Size(34, 20)
        Me.txtDecimalPlaces.TabIndex = 78
        Me.txtDecimalPlaces.Visible = False
        '
        'frmWeighedItemOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 401)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtDecimalPlaces)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkEnableDiscoScaleMode)
        Me.Controls.Add(Me.ckAllowManualTare)
        Me.Controls.Add(Me.lblAssumeDecimalLocation)
        Me.Controls.Add(Me.txtAssumeDecimalLocation)
        Me.Controls.Add(Me.chkAssumeDecimal)
        Me.Controls.Add(Me.ckPromptTare)
        Me.Controls.Add(Me.chkRecordTareInDesc)
        Me.Controls.Add(Me.ckEnableIntegratedScale)
        Me.Controls.Add(Me.cbAction)
        Me.Controls.Add(Me.lblAction)
        Me.Controls.Add(Me.ckQuantityDiscount)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtTare)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cbSearchField)
        Me.Controls.Add(Me.Label36)
        Me.Controls.Add(Me.txtSearchText)
        Me.Controls.Add(Me.cbUOM)
        Me.Controls.Add(Me.Label39)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.ChangePOSTip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWeighedItemOptions"
        Me.Text = "WeighedItemOptions"
        CType(Me.ChangePOSTip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChangePOSTip As System.Windows.Forms.PictureBox
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblAssumeDecimalLocation As System.Windows.Forms.Label
    Friend WithEvents txtAssumeDecimalLocation As System.Windows.Forms.TextBox
    Friend WithEvents chkAssumeDecimal As System.Windows.Forms.CheckBox
    Friend WithEvents ckPromptTare As System.Windows.Forms.CheckBox
    Friend WithEvents chkRecordTareInDesc As System.Windows.Forms.CheckBox
    Friend WithEvents ckEnableIntegratedScale As System.Windows.Forms.CheckBox
    Friend WithEvents cbAction As System.Windows.Forms.ComboBox
    Friend WithEvents lblAction As System.Windows.Forms.Label
    Friend WithEvents ckQuantityDiscount As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtTare As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbSearchField As System.Windows.Forms.ComboBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents txtSearchText As System.Windows.Forms.TextBox
    Friend WithEvents cbUOM As System.Windows.Forms.ComboBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents ckAllowManualTare As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnableDiscoScaleMode As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDecimalPlaces As System.Windows.Forms.TextBox
End Class
