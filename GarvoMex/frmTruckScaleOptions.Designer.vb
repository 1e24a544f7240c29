<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTruckScaleOptions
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
        Me.pTruckScale = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.ckAllowScrapFunctions = New System.Windows.Forms.CheckBox()
        Me.lblTruckScaleMode = New System.Windows.Forms.Label()
        Me.cbTruckScaleMode = New System.Windows.Forms.ComboBox()
        Me.lblScrapItemNumberField = New System.Windows.Forms.Label()
        Me.txtScrapItemNumberField = New System.Windows.Forms.TextBox()
        Me.lblSurchargeSearchText = New System.Windows.Forms.Label()
        Me.txtSurchargeSearchText = New System.Windows.Forms.TextBox()
        Me.lblSurchargePercentFieldName = New System.Windows.Forms.Label()
        Me.txtSurchargePercentFieldName = New System.Windows.Forms.TextBox()
        Me.lblDaysTillTareExpires = New System.Windows.Forms.Label()
        Me.nudDaysTillTareExpires = New System.Windows.Forms.NumericUpDown()
        Me.ckEnableOriginDestination = New System.Windows.Forms.CheckBox()
        Me.lblSoConversionDelay = New System.Windows.Forms.Label()
        Me.nudSoConversionDelay = New System.Windows.Forms.NumericUpDown()
        Me.pTruckScale.SuspendLayout()
        CType(Me.nudDaysTillTareExpires, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSoConversionDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pTruckScale
        '
        Me.pTruckScale.Controls.Add(Me.lblTitle)
        Me.pTruckScale.Controls.Add(Me.ckAllowScrapFunctions)
        Me.pTruckScale.Controls.Add(Me.lblTruckScaleMode)
        Me.pTruckScale.Controls.Add(Me.cbTruckScaleMode)
        Me.pTruckScale.Controls.Add(Me.lblScrapItemNumberField)
        Me.pTruckScale.Controls.Add(Me.txtScrapItemNumberField)
        Me.pTruckScale.Controls.Add(Me.lblSurchargeSearchText)
        Me.pTruckScale.Controls.Add(Me.txtSurchargeSearchText)
        Me.pTruckScale.Controls.Add(Me.lblSurchargePercentFieldName)
        Me.pTruckScale.Controls.Add(Me.txtSurchargePercentFieldName)
        Me.pTruckScale.Controls.Add(Me.lblDaysTillTareExpires)
        Me.pTruckScale.Controls.Add(Me.nudDaysTillTareExpires)
        Me.pTruckScale.Controls.Add(Me.ckEnableOriginDestination)
        Me.pTruckScale.Controls.Add(Me.lblSoConversionDelay)
        Me.pTruckScale.Controls.Add(Me.nudSoConversionDelay)
        Me.pTruckScale.Location = New System.Drawing.Point(12, 12)
        Me.pTruckScale.Name = "pTruckScale"
        Me.pTruckScale.Size = New System.Drawing.Size(455, 365)
        Me.pTruckScale.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblTitle.Location = New System.Drawing.Point(15, 14)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Truck Scale Options"
        '
        'ckAllowScrapFunctions
        '
        Me.ckAllowScrapFunctions.AutoSize = True
        Me.ckAllowScrapFunctions.Location = New System.Drawing.Point(35, 44)
        Me.ckAllowScrapFunctions.Name = "ckAllowScrapFunctions"
        Me.ckAllowScrapFunctions.TabIndex = 1
        Me.ckAllowScrapFunctions.Text = "Enable the truck scale functions"
        '
        'lblTruckScaleMode
        '
        Me.lblTruckScaleMode.Location = New System.Drawing.Point(35, 76)
        Me.lblTruckScaleMode.Name = "lblTruckScaleMode"
        Me.lblTruckScaleMode.Size = New System.Drawing.Size(200, 21)
        Me.lblTruckScaleMode.TabIndex = 2
        Me.lblTruckScaleMode.Text = "Truck scale mode"
        '
        'cbTruckScaleMode
        '
        Me.cbTruckScaleMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTruckScaleMode.Items.AddRange(New Object() {"Selling", "Receiving", "ReceivingNoTare", "Mixed"})
        Me.cbTruckScaleMode.Location = New System.Drawing.Point(240, 73)
        Me.cbTruckScaleMode.Name = "cbTruckScaleMode"
        Me.cbTruckScaleMode.Size = New System.Drawing.Size(180, 21)
        Me.cbTruckScaleMode.TabIndex = 3
        '
        'lblScrapItemNumberField
        '
        Me.lblScrapItemNumberField.Location = New System.Drawing.Point(35, 108)
        Me.lblScrapItemNumberField.Name = "lblScrapItemNumberField"
        Me.lblScrapItemNumberField.Size = New System.Drawing.Size(200, 21)
        Me.lblScrapItemNumberField.TabIndex = 4
        Me.lblScrapItemNumberField.Text = "Customer field with the bulk item"
        '
        'txtScrapItemNumberField
        '
        Me.txtScrapItemNumberField.Location = New System.Drawing.Point(240, 105)
        Me.txtScrapItemNumberField.Name = "txtScrapItemNumberField"
        Me.txtScrapItemNumberField.Size = New System.Drawing.Size(180, 20)
        Me.txtScrapItemNumberField.TabIndex = 5
        '
        'lblSurchargeSearchText
        '
        Me.lblSurchargeSearchText.Location = New System.Drawing.Point(35, 140)
        Me.lblSurchargeSearchText.Name = "lblSurchargeSearchText"
        Me.lblSurchargeSearchText.Size = New System.Drawing.Size(200, 21)
        Me.lblSurchargeSearchText.TabIndex = 6
        Me.lblSurchargeSearchText.Text = "Surcharge item search text"
        '
        'txtSurchargeSearchText
        '
        Me.txtSurchargeSearchText.Location = New System.Drawing.Point(240, 137)
        Me.txtSurchargeSearchText.Name = "txtSurchargeSearchText"
        Me.txtSurchargeSearchText.Size = New System.Drawing.Size(180, 20)
        Me.txtSurchargeSearchText.TabIndex = 7
        '
        'lblSurchargePercentFieldName
        '
        Me.lblSurchargePercentFieldName.Location = New System.Drawing.Point(35, 172)
        Me.lblSurchargePercentFieldName.Name = "lblSurchargePercentFieldName"
        Me.lblSurchargePercentFieldName.Size = New System.Drawing.Size(200, 21)
        Me.lblSurchargePercentFieldName.TabIndex = 8
        Me.lblSurchargePercentFieldName.Text = "Item field with the surcharge %"
        '
        'txtSurchargePercentFieldName
        '
        Me.txtSurchargePercentFieldName.Location = New System.Drawing.Point(240, 169)
        Me.txtSurchargePercentFieldName.Name = "txtSurchargePercentFieldName"
        Me.txtSurchargePercentFieldName.Size = New System.Drawing.Size(180, 20)
        Me.txtSurchargePercentFieldName.TabIndex = 9
        '
        'lblDaysTillTareExpires
        '
        Me.lblDaysTillTareExpires.Location = New System.Drawing.Point(35, 204)
        Me.lblDaysTillTareExpires.Name = "lblDaysTillTareExpires"
        Me.lblDaysTillTareExpires.Size = New System.Drawing.Size(200, 21)
        Me.lblDaysTillTareExpires.TabIndex = 10
        Me.lblDaysTillTareExpires.Text = "Days until a tare expires (0: never)"
        '
        'nudDaysTillTareExpires
        '
        Me.nudDaysTillTareExpires.Location = New System.Drawing.Point(240, 201)
        Me.nudDaysTillTareExpires.Maximum = New Decimal(New Integer() {3650, 0, 0, 0})
        Me.nudDaysTillTareExpires.Name = "nudDaysTillTareExpires"
        Me.nudDaysTillTareExpires.Size = New System.Drawing.Size(80, 20)
        Me.nudDaysTillTareExpires.TabIndex = 11
        '
        'ckEnableOriginDestination
        '
        Me.ckEnableOriginDestination.AutoSize = True
        Me.ckEnableOriginDestination.Location = New System.Drawing.Point(35, 236)
        Me.ckEnableOriginDestination.Name = "ckEnableOriginDestination"
        Me.ckEnableOriginDestination.TabIndex = 12
        Me.ckEnableOriginDestination.Text = "Ask for the origin and destination"
        '
        'lblSoConversionDelay
        '
        Me.lblSoConversionDelay.Location = New System.Drawing.Point(35, 268)
        Me.lblSoConversionDelay.Name = "lblSoConversionDelay"
        Me.lblSoConversionDelay.Size = New System.Drawing.Size(200, 21)
        Me.lblSoConversionDelay.TabIndex = 13
        Me.lblSoConversionDelay.Text = "Sales order conversion delay (s)"
        '
        'nudSoConversionDelay
        '
        Me.nudSoConversionDelay.Location = New System.Drawing.Point(240, 265)
        Me.nudSoConversionDelay.Name = "nudSoConversionDelay"
        Me.nudSoConversionDelay.Size = New System.Drawing.Size(80, 20)
        Me.nudSoConversionDelay.TabIndex = 14
        '
        'frmTruckScaleOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 436)
        Me.ControlBox = False
        Me.Controls.Add(Me.pTruckScale)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTruckScaleOptions"
        Me.Text = "Truck Scale Options"
        Me.pTruckScale.ResumeLayout(False)
        Me.pTruckScale.PerformLayout()
        CType(Me.nudDaysTillTareExpires, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSoConversionDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pTruckScale As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents ckAllowScrapFunctions As System.Windows.Forms.CheckBox
    Friend WithEvents lblTruckScaleMode As System.Windows.Forms.Label
    Friend WithEvents cbTruckScaleMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblScrapItemNumberField As System.Windows.Forms.Label
    Friend WithEvents txtScrapItemNumberField As System.Windows.Forms.TextBox
    Friend WithEvents lblSurchargeSearchText As System.Windows.Forms.Label
    Friend WithEvents txtSurchargeSearchText As System.Windows.Forms.TextBox
    Friend WithEvents lblSurchargePercentFieldName As System.Windows.Forms.Label
    Friend WithEvents txtSurchargePercentFieldName As System.Windows.Forms.TextBox
    Friend WithEvents lblDaysTillTareExpires As System.Windows.Forms.Label
    Friend WithEvents nudDaysTillTareExpires As System.Windows.Forms.NumericUpDown
    Friend WithEvents ckEnableOriginDestination As System.Windows.Forms.CheckBox
    Friend WithEvents lblSoConversionDelay As System.Windows.Forms.Label
    Friend WithEvents nudSoConversionDelay As System.Windows.Forms.NumericUpDown
End Class
