<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRandomWeight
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
        Me.ckEnableRandomWeightFeatures = New System.Windows.Forms.CheckBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.chkUseExpandedTotalPrice = New System.Windows.Forms.CheckBox()
        Me.chkLookupMatchingUPC = New System.Windows.Forms.CheckBox()
        Me.chkEnableCustomLotTracking = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tab = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.optLabelsContainOnlyItem = New System.Windows.Forms.RadioButton()
        Me.chkWeightLabels3Decimal = New System.Windows.Forms.CheckBox()
        Me.optLabelsContainWeight = New System.Windows.Forms.RadioButton()
        Me.optLabelsContainPrice = New System.Windows.Forms.RadioButton()
        Me.chkLabelsIncludeTax = New System.Windows.Forms.CheckBox()
        Me.ckUsePriceEnforcement = New System.Windows.Forms.CheckBox()
        Me.ckReverseQtyCalc = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.optVoucherLabelsContainOnlyItem = New System.Windows.Forms.RadioButton()
        Me.chkVoucherWeightLabels3Decimal = New System.Windows.Forms.CheckBox()
        Me.optVoucherLabelsContainWeight = New System.Windows.Forms.RadioButton()
        Me.optVoucherLabelsContainPrice = New System.Windows.Forms.RadioButton()
        Me.chkVoucherLabelsIncludeTax = New System.Windows.Forms.CheckBox()
        Me.ckVoucherUsePriceEnforcement = New System.Windows.Forms.CheckBox()
        Me.ckVoucherReverseQtyCalc = New System.Windows.Forms.CheckBox()
        Me.chkUseExpandedTotalPriceItemSKU = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tab.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ckEnableRandomWeightFeatures
        '
        Me.ckEnableRandomWeightFeatures.AutoSize = True
        Me.ckEnableRandomWeightFeatures.Location = New System.Drawing.Point(33, 45)
        Me.ckEnableRandomWeightFeatures.Name = "ckEnableRandomWeightFeatures"
        Me.ckEnableRandomWeightFeatures.Size = New System.Drawing.Size(172, 17)
        Me.ckEnableRandomWeightFeatures.TabIndex = 33
        Me.ckEnableRandomWeightFeatures.Text = "Enable random weight features"
        Me.ckEnableRandomWeightFeatures.UseVisualStyleBackColor = True
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = Global.GarvoMex.My.Resources.Resources.QB_Check_I
        Me.PictureBox3.ImageLocation = ""
        Me.PictureBox3.Location = New System.Drawing.Point(193, 9)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Padding = New System.Windows.Forms.Padding(5)
        Me.PictureBox3.Size = New System.Drawing.Size(23, 23)
        Me.PictureBox3.TabIndex = 19
        Me.PictureBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox3, "Options that will apply when scanning complex barcodes." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Random weight barcodes w" & _
                "ill most commonly start with 2 or" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "02 and contain the in" & _
                "formation to look up the item and the price to sell it at. ")
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblHeader.Location = New System.Drawing.Point(12, 9)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(175, 16)
        Me.lblHeader.TabIndex = 56
        Me.lblHeader.Text = "Random Weight Options"
        '
        'chkUseExpandedTotalPrice
        '
        Me.chkUseExpandedTotalPrice.AutoSize = True
        Me.chkUseExpandedTotalPrice.Location = New System.Drawing.Point(50, 69)
        Me.chkUseExpandedTotalPrice.Name = "chkUseExpandedTotalPrice"
        Me.chkUseExpandedTotalPrice.Size = New System.Drawing.Size(217, 17)
        Me.chkUseExpandedTotalPrice.TabIndex = 57
        Me.chkUseExpandedTotalPrice.Text = "Scale is set print total prices over $99.99"
        Me.chkUseExpandedTotalPrice.UseVisualStyleBackColor = True
        '
        'chkLookupMatchingUPC
        '
        Me.chkLookupMatchingUPC.AutoSize = True
        Me.chkLookupMatchingUPC.Location = New System.Drawing.Point(50, 116)
        Me.chkLookupMatchingUPC.Name = "chkLookupMatchingUPC"
        Me.chkLookupMatchingUPC.Size = New System.Drawing.Size(248, 17)
        Me.chkLookupMatchingUPC.TabIndex = 59
        Me.chkLookupMatchingUPC.Text = "Look for matching UPC before parsing barcode" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.chkLookupMatchingUPC.UseVisualStyleBackColor = True
        '
        'chkEnableCustomLotTracking
        '
        Me.chkEnableCustomLotTracking.AutoSize = True
        Me.chkEnableCustomLotTracking.Location = New System.Drawing.Point(50, 139)
        Me.chkEnableCustomLotTracking.Name = "chkEnableCustomLotTracking"
        Me.chkEnableCustomLotTracking.Size = New System.Drawing.Size(227, 17)
        Me.chkEnableCustomLotTracking.TabIndex = 60
        Me.chkEnableCustomLotTracking.Text = "Enable custom ability lot tracking barcodes"
        Me.chkEnableCustomLotTracking.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.GarvoMex.My.Resources.Resources.QB_Check_I
        Me.PictureBox1.ImageLocation = ""
        Me.PictureBox1.Location = New System.Drawing.Point(304, 110)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Padding = New System.Windows.Forms.Padding(5)
        Me.PictureBox1.Size = New System.Drawing.Size(23, 23)
        Me.PictureBox1.TabIndex = 63
        Me.PictureBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox1, "Check this option if you have valid UPCs in your system that conform to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "a random weight f" & _
                "ormat. This will search the inventory list for a" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "matching UP" & _
                "C before parsing out the barcode.")
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 0
        Me.ToolTip1.AutoPopDelay = 30000
        Me.ToolTip1.ForeColor = System.Drawing.Color.DarkGreen
        Me.ToolTip1.InitialDelay = 250
        Me.ToolTip1.ReshowDelay = 50
        '
        'tab
        '
        Me.tab.Controls.Add(Me.TabPage1)
        Me.tab.Controls.Add(Me.TabPage2)
        Me.tab.Location = New System.Drawing.Point(50, 162)
        Me.tab.Name = "tab"
        Me.tab.SelectedIndex = 0
        Me.tab.Size = New System.Drawing.Size(327, 234)
        Me.tab.TabIndex = 66
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.optLabelsContainOnlyItem)
        Me.TabPage1.Controls.Add(Me.chkWeightLabels3Decimal)
        Me.TabPage1.Controls.Add(Me.optLabelsContainWeight)
        Me.TabPage1.Controls.Add(Me.optLabelsContainPrice)
        Me.TabPage1.Controls.Add(Me.chkLabelsIncludeTax)
        Me.TabPage1.Controls.Add(Me.ckUsePriceEnforcement)
        Me.TabPage1.Controls.Add(Me.ckReverseQtyCalc)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(319, 208)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Sales Receipts"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'optLabelsContainOnlyItem
        '
        Me.optLabelsContainOnlyItem.AutoSize = True
        Me.optLabelsContainOnlyItem.Location = New System.Drawing.Point(9, 187)
        Me.optLabelsContainOnlyItem.Name = "optLabelsContainOnlyItem"
        Me.optLabelsContainOnlyItem.Size = New System.Drawing.Size(285, 17)
        Me.optLabelsContainOnlyItem.TabIndex = 72
        Me.optLabelsContainOnlyItem.TabStop = True
        Me.optLabelsContainOnlyItem.Text = "Only Read the Item Number Information from My Labels"
        Me.optLabelsContainOnlyItem.UseVisualStyleBackColor = True
        '
        'chkWeightLabels3Decimal
        '
        Me.chkWeightLabels3Decimal.AutoSize = True
        Me.chkWeightLabels3Decimal.Location = New System.Drawing.Point(35, 150)
        Me.chkWeightLabels3Decimal.Name = "chkWeightLabels3Decimal"
        Me.chkWeightLabels3Decimal.Size = New System.Drawing.Size(177, 17)
        Me.chkWeightLabels3Decimal.TabIndex = 71
        Me.chkWeightLabels3Decimal.Text = "Labels use three decimal places"
        Me.chkWeightLabels3Decimal.UseVisualStyleBackColor = True
        '
        'optLabelsContainWeight
        '
        Me.optLabelsContainWeight.AutoSize = True
        Me.optLabelsContainWeight.Location = New System.Drawing.Point(9, 127)
        Me.optLabelsContainWeight.Name = "optLabelsContainWeight"
        Me.optLabelsContainWeight.Size = New System.Drawing.Size(276, 17)
        Me.optLabelsContainWeight.TabIndex = 70
        Me.optLabelsContainWeight.TabStop = True
        Me.optLabelsContainWeight.Text = "My random weight tags contain weight, not total price"
        Me.optLabelsContainWeight.UseVisualStyleBackColor = True
        '
        'optLabelsContainPrice
        '
        Me.optLabelsContainPrice.AutoSize = True
        Me.optLabelsContainPrice.Location = New System.Drawing.Point(9, 11)
        Me.optLabelsContainPrice.Name = "optLabelsContainPrice"
        Me.optLabelsContainPrice.Size = New System.Drawing.Size(295, 17)
        Me.optLabelsContainPrice.TabIndex = 69
        Me.optLabelsContainPrice.TabStop = True
        Me.optLabelsContainPrice.Text = "My random weight tags contain total price (most common)"
        Me.optLabelsContainPrice.UseVisualStyleBackColor = True
        '
        'chkLabelsIncludeTax
        '
        Me.chkLabelsIncludeTax.AutoSize = True
        Me.chkLabelsIncludeTax.Location = New System.Drawing.Point(35, 91)
        Me.chkLabelsIncludeTax.Name = "chkLabelsIncludeTax"
        Me.chkLabelsIncludeTax.Size = New System.Drawing.Size(276, 17)
        Me.chkLabelsIncludeTax.TabIndex = 68
        Me.chkLabelsIncludeTax.Text = "My random weight tags include tax (regional tax laws)"
        Me.chkLabelsIncludeTax.UseVisualStyleBackColor = True
        '
        'ckUsePriceEnforcement
        '
        Me.ckUsePriceEnforcement.AutoSize = True
        Me.ckUsePriceEnforcement.Location = New System.Drawing.Point(54, 57)
        Me.ckUsePriceEnforcement.Name = "ckUsePriceEnforcement"
        Me.ckUsePriceEnforcement.Size = New System.Drawing.Size(260, 30)
        Me.ckUsePriceEnforcement.TabIndex = 67
        Me.ckUsePriceEnforcement.Text = "Force final price to match label " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(To Fix " & _
    "Inconsistent Rounding by Scale and POS)"
        Me.ckUsePriceEnforcement.UseVisualStyleBackColor = True
        '
        'ckReverseQtyCalc
        '
        Me.ckReverseQtyCalc.AutoSize = True
        Me.ckReverseQtyCalc.Location = New System.Drawing.Point(35, 34)
        Me.ckReverseQtyCalc.Name = "ckReverseQtyCalc"
        Me.ckReverseQtyCalc.Size = New System.Drawing.Size(201, 17)
        Me.ckReverseQtyCalc.TabIndex = 66
        Me.ckReverseQtyCalc.Text = "Calculate qty from scanned barcodes"
        Me.ckReverseQtyCalc.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.optVoucherLabelsContainOnlyItem)
        Me.TabPage2.Controls.Add(Me.chkVoucherWeightLabels3Decimal)
        Me.TabPage2.Controls.Add(Me.optVoucherLabelsContainWeight)
        Me.TabPage2.Controls.Add(Me.optVoucherLabelsContainPrice)
        Me.TabPage2.Controls.Add(Me.chkVoucherLabelsIncludeTax)
        Me.TabPage2.Controls.Add(Me.ckVoucherUsePriceEnforcement)
        Me.TabPage2.Controls.Add(Me.ckVoucherReverseQtyCalc)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(319, 208)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Vouchers"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'optVoucherLabelsContainOnlyItem
        '
        Me.optVoucherLabelsContainOnlyItem.AutoSize = True
        Me.optVoucherLabelsContainOnlyItem.Location = New System.Drawing.Point(9, 187)
        Me.optVoucherLabelsContainOnlyItem.Name = "optVoucherLabelsContainOnlyItem"
        Me.optVoucherLabelsContainOnlyItem.Size = New System.Drawing.Size(285, 17)
        Me.optVoucherLabelsContainOnlyItem.TabIndex = 79
        Me.optVoucherLabelsContainOnlyItem.TabStop = True
        Me.optVoucherLabelsContainOnlyItem.Text = "Only Read the Item Number Information from My Labels"
        Me.optVoucherLabelsContainOnlyItem.UseVisualStyleBackColor = True
        '
        'chkVoucherWeightLabels3Decimal
        '
        Me.chkVoucherWeightLabels3Decimal.AutoSize = True
        Me.chkVoucherWeightLabels3Decimal.Location = New System.Drawing.Point(35, 150)
        Me.chkVoucherWeightLabels3Decimal.Name = "chkVoucherWeightLabels3Decimal"
        Me.chkVoucherWeightLabels3Decimal.Size = New System.Drawing.Size(177, 17)
        Me.chkVoucherWeightLabels3Decimal.TabIndex = 78
        Me.chkVoucherWeightLabels3Decimal.Text = "Labels use three decimal places"
        Me.chkVoucherWeightLabels3Decimal.UseVisualStyleBackColor = True
        '
        'optVoucherLabelsContainWeight
        '
        Me.optVoucherLabelsContainWeight.AutoSize = True
        Me.optVoucherLabelsContainWeight.Location = New System.Drawing.Point(9, 127)
        Me.optVoucherLabelsContainWeight.Name = "optVoucherLabelsContainWeight"
        Me.optVoucherLabelsContainWeight.Size = New System.Drawing.Size(276, 17)
        Me.optVoucherLabelsContainWeight.TabIndex = 77
        Me.optVoucherLabelsContainWeight.TabStop = True
        Me.optVoucherLabelsContainWeight.Text = "My random weight tags contain weight, not total price"
        Me.optVoucherLabelsContainWeight.UseVisualStyleBackColor = True
        '
        'optVoucherLabelsContainPrice
        '
        Me.optVoucherLabelsContainPrice.AutoSize = True
        Me.optVoucherLabelsContainPrice.Location = New System.Drawing.Point(9, 11)
        Me.optVoucherLabelsContainPrice.Name = "optVoucherLabelsContainPrice"
        Me.optVoucherLabelsContainPrice.Size = New System.Drawing.Size(295, 17)
        Me.optVoucherLabelsContainPrice.TabIndex = 76
        Me.optVoucherLabelsContainPrice.TabStop = True
        Me.optVoucherLabelsContainPrice.Text = "My random weight tags contain total price (most common)"
        Me.optVoucherLabelsContainPrice.UseVisualStyleBackColor = True
        '
        'chkVoucherLabelsIncludeTax
        '
        Me.chkVoucherLabelsIncludeTax.AutoSize = True
        Me.chkVoucherLabelsIncludeTax.Location = New System.Drawing.Point(35, 91)
        Me.chkVoucherLabelsIncludeTax.Name = "chkVoucherLabelsIncludeTax"
        Me.chkVoucherLabelsIncludeTax.Size = New System.Drawing.Size(276, 17)
        Me.chkVoucherLabelsIncludeTax.TabIndex = 75
        Me.chkVoucherLabelsIncludeTax.Text = "My random weight tags include tax (regional tax laws)"
        Me.chkVoucherLabelsIncludeTax.UseVisualStyleBackColor = True
        '
        'ckVoucherUsePriceEnforcement
        '
        Me.ckVoucherUsePriceEnforcement.AutoSize = True
        Me.ckVoucherUsePriceEnforcement.Location = New System.Drawing.Point(54, 57)
        Me.ckVoucherUsePriceEnforcement.Name = "ckVoucherUsePriceEnforcement"
        Me.ckVoucherUsePriceEnforcement.Size = New System.Drawing.Size(260, 30)
        Me.ckVoucherUsePriceEnforcement.TabIndex = 74
        Me.ckVoucherUsePriceEnforcement.Text = "Force final price to match label " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(To Fix " & _
    "Inconsistent Rounding by Scale and POS)"
        Me.ckVoucherUsePriceEnforcement.UseVisualStyleBackColor = True
        '
        'ckVoucherReverseQtyCalc
        '
        Me.ckVoucherReverseQtyCalc.AutoSize = True
        Me.ckVoucherReverseQtyCalc.Location = New System.Drawing.Point(35, 34)
        Me.ckVoucherReverseQtyCalc.Name = "ckVoucherReverseQtyCalc"
        Me.ckVoucherReverseQtyCalc.Size = New System.Drawing.Size(201, 17)
        Me.ckVoucherReverseQtyCalc.TabIndex = 73
        Me.ckVoucherReverseQtyCalc.Text = "Calculate qty from scanned barcodes"
        Me.ckVoucherReverseQtyCalc.UseVisualStyleBackColor = True
        '
        'chkUseExpandedTotalPriceItemSKU
        '
        Me.chkUseExpandedTotalPriceItemSKU.AutoSize = True
        Me.chkUseExpandedTotalPriceItemSKU.Location = New System.Drawing.Point(64, 92)
        Me.chkUseExpandedTotalPriceItemSKU.Name = "chkUseExpandedTotalPriceItemSKU"
        Me.chkUseExpandedTotalPriceItemSKU.Size = New System.Drawing.Size(309, 17)
        Me.chkUseExpandedTotalPriceItemSKU.TabIndex = 67
        Me.chkUseExpandedTotalPriceItemSKU.Text = "Extra character comes from item SKU, instead of check digit"
        Me.chkUseExpandedTotalPriceItemSKU.UseVisualStyleBackColor = True
        '
        'frmRandomWeight
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(389, 412)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkUseExpandedTotalPriceItemSKU)
        Me.Controls.Add(Me.tab)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.chkEnableCustomLotTracking)
        Me.Controls.Add(Me.chkLookupMatchingUPC)
        Me.Controls.Add(Me.chkUseExpandedTotalPrice)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.ckEnableRandomWeightFeatures)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRandomWeight"
        Me.Text = "RandomWeight"
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tab.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ckEnableRandomWeightFeatures As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents chkUseExpandedTotalPrice As System.Windows.Forms.CheckBox
    Friend WithEvents chkLookupMatchingUPC As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnableCustomLotTracking As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tab As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents optLabelsContainOnlyItem As System.Windows.Forms.RadioButton
    Friend WithEvents chkWeightLabels3Decimal As System.Windows.Forms.CheckBox
    Friend WithEvents optLabelsContainWeight As System.Windows.Forms.RadioButton
    Friend WithEvents optLabelsContainPrice As System.Windows.Forms.RadioButton
    Friend WithEvents chkLabelsIncludeTax As System.Windows.Forms.CheckBox
    Friend WithEvents ckUsePriceEnforcement As System.Windows.Forms.CheckBox
    Friend WithEvents ckReverseQtyCalc As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents optVoucherLabelsContainOnlyItem As System.Windows.Forms.RadioButton
    Friend WithEvents chkVoucherWeightLabels3Decimal As System.Windows.Forms.CheckBox
    Friend WithEvents optVoucherLabelsContainWeight As System.Windows.Forms.RadioButton
    Friend WithEvents optVoucherLabelsContainPrice As System.Windows.Forms.RadioButton
    Friend WithEvents chkVoucherLabelsIncludeTax As System.Windows.Forms.CheckBox
    Friend WithEvents ckVoucherUsePriceEnforcement As System.Windows.Forms.CheckBox
    Friend WithEvents ckVoucherReverseQtyCalc As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseExpandedTotalPriceItemSKU As System.Windows.Forms.CheckBox
End Class
