<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStoredTares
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
        Me.txtTare = New System.Windows.Forms.TextBox()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.grpAddNewTare = New System.Windows.Forms.GroupBox()
        Me.chkDontAttachToCustomer = New System.Windows.Forms.CheckBox()
        Me.cmdDeleteTare = New System.Windows.Forms.Button()
        Me.chkAllowAutoUpdate = New System.Windows.Forms.CheckBox()
        Me.txtTareID = New System.Windows.Forms.TextBox()
        Me.cmdSetTare = New System.Windows.Forms.Button()
        Me.lblTareValue = New System.Windows.Forms.Label()
        Me.txtTareValue = New System.Windows.Forms.TextBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblDateAddedValue = New System.Windows.Forms.Label()
        Me.lblDateAdded = New System.Windows.Forms.Label()
        Me.lblTruckPlate = New System.Windows.Forms.Label()
        Me.lblTruckName = New System.Windows.Forms.Label()
        Me.txtTareName = New System.Windows.Forms.TextBox()
        Me.txtTareDescription = New System.Windows.Forms.TextBox()
        Me.cmdSetReceivingMode = New System.Windows.Forms.Button()
        Me.cmdCancelTareSelectTouch = New System.Windows.Forms.Button()
        Me.cmdSetSellingMode = New System.Windows.Forms.Button()
        Me.cmdSearchTares = New System.Windows.Forms.Button()
        Me.cmdEditSelectedTare = New System.Windows.Forms.Button()
        Me.cmdSetReceivingModeNoTare = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.UID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.POSCustomerListID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AllowAutoUpdate = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DontAttachToCustomer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DteRecorded = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LicensePlate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TheTareName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TareValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpAddNewTare.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtTare
        '
        Me.txtTare.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTare.Location = New System.Drawing.Point(79, 38)
        Me.txtTare.Name = "txtTare"
        Me.txtTare.Size = New System.Drawing.Size(188, 20)
        Me.txtTare.TabIndex = 7
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblHeader.Location = New System.Drawing.Point(12, 8)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(99, 16)
        Me.lblHeader.TabIndex = 58
        Me.lblHeader.Text = "Stored Tares"
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = My.Resources.Resources.QB_Check_I
        Me.PictureBox3.ImageLocation = ""
        Me.PictureBox3.Location = New System.Drawing.Point(117, 4)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Padding = New System.Windows.Forms.Padding(5)
        Me.PictureBox3.Size = New System.Drawing.Size(23, 23)
        Me.PictureBox3.TabIndex = 57
        Me.PictureBox3.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 59
        Me.Label1.Text = "Find Tag"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(346, 25)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 45)
        Me.cmdAdd.TabIndex = 8
        Me.cmdAdd.Text = "Add New"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'grpAddNewTare
        '
        Me.grpAddNewTare.Controls.Add(Me.chkDontAttachToCustomer)
        Me.grpAddNewTare.Controls.Add(Me.cmdDeleteTare)
        Me.grpAddNewTare.Controls.Add(Me.chkAllowAutoUpdate)
        Me.grpAddNewTare.Controls.Add(Me.txtTareID)
        Me.grpAddNewTare.Controls.Add(Me.cmdSetTare)
        Me.grpAddNewTare.Controls.Add(Me.lblTareValue)
        Me.grpAddNewTare.Controls.Add(Me.txtTareValue)
        Me.grpAddNewTare.Controls.Add(Me.cmdSave)
        Me.grpAddNewTare.Controls.Add(Me.cmdCancel)
        Me.grpAddNewTare.Controls.Add(Me.lblDateAddedValue)
        Me.grpAddNewTare.Controls.Add(Me.lblDateAdded)
        Me.grpAddNewTare.Controls.Add(Me.lblTruckPlate)
        Me.grpAddNewTare.Controls.Add(Me.lblTruckName)
        Me.grpAddNewTare.Controls.Add(Me.txtTareName)
        Me.grpAddNewTare.Controls.Add(Me.txtTareDescription)
        Me.grpAddNewTare.Location = New System.Drawing.Point(12, 25)
        Me.grpAddNewTare.Name = "grpAddNewTare"
        Me.grpAddNewTare.Size = New System.Drawing.Size(438, 412)
        Me.grpAddNewTare.TabIndex = 61
        Me.grpAddNewTare.TabStop = False
        Me.grpAddNewTare.Text = "Add Stored Tare"
        Me.grpAddNewTare.Visible = False
        '
        'chkDontAttachToCustomer
        '
        Me.chkDontAttachToCustomer.AutoSize = True
        Me.chkDontAttachToCustomer.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDontAttachToCustomer.Location = New System.Drawing.Point(42, 181)
        Me.chkDontAttachToCustomer.Name = "chkDontAttachToCustomer"
        Me.chkDontAttachToCustomer.Size = New System.Drawing.Size(187, 17)
        Me.chkDontAttachToCustomer.TabIndex = 26
        Me.chkDontAttachToCustomer.Text = "Truck isnt exclusive to a customer"
        Me.chkDontAttachToCustomer.UseVisualStyleBackColor = True
        '
        'cmdDeleteTare
        '
        Me.cmdDeleteTare.Location = New System.Drawing.Point(45, 235)
        Me.cmdDeleteTare.Name = "cmdDeleteTare"
        Me.cmdDeleteTare.Size = New System.Drawing.Size(101, 23)
        Me.cmdDeleteTare.TabIndex = 25
        Me.cmdDeleteTare.Text = "Delete This Tare"
        Me.cmdDeleteTare.UseVisualStyleBackColor = True
        '
        'chkAllowAutoUpdate
        '
        Me.chkAllowAutoUpdate.AutoSize = True
        Me.chkAllowAutoUpdate.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAllowAutoUpdate.Location = New System.Drawing.Point(42, 149)
        Me.chkAllowAutoUpdate.Name = "chkAllowAutoUpdate"
        Me.chkAllowAutoUpdate.Size = New System.Drawing.Size(251, 17)
        Me.chkAllowAutoUpdate.TabIndex = 24
        Me.chkAllowAutoUpdate.Text = "Allow Auto Update of Tare From Sales Receipts"
        Me.chkAllowAutoUpdate.UseVisualStyleBackColor = True
        '
        'txtTareID
        '
        Me.txtTareID.Location = New System.Drawing.Point(33, 275)
        Me.txtTareID.Name = "txtTareID"
        Me.txtTareID.Size = New System.Drawing.Size(100, 20)
        Me.txtTareID.TabIndex = 6
        Me.txtTareID.Visible = False
        '
        'cmdSetTare
        '
        Me.cmdSetTare.Location = New System.Drawing.Point(257, 87)
        Me.cmdSetTare.Name = "cmdSetTare"
        Me.cmdSetTare.Size = New System.Drawing.Size(66, 26)
        Me.cmdSetTare.TabIndex = 3
        Me.cmdSetTare.Text = "Set Tare"
        Me.cmdSetTare.UseVisualStyleBackColor = True
        Me.cmdSetTare.Visible = False
        '
        'lblTareValue
        '
        Me.lblTareValue.AutoSize = True
        Me.lblTareValue.Location = New System.Drawing.Point(42, 94)
        Me.lblTareValue.Name = "lblTareValue"
        Me.lblTareValue.Size = New System.Drawing.Size(66, 13)
        Me.lblTareValue.TabIndex = 23
        Me.lblTareValue.Text = "Tare Weight"
        '
        'txtTareValue
        '
        Me.txtTareValue.Location = New System.Drawing.Point(143, 91)
        Me.txtTareValue.Name = "txtTareValue"
        Me.txtTareValue.ReadOnly = True
        Me.txtTareValue.Size = New System.Drawing.Size(100, 20)
        Me.txtTareValue.TabIndex = 2
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(274, 235)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 23)
        Me.cmdSave.TabIndex = 4
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(180, 235)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblDateAddedValue
        '
        Me.lblDateAddedValue.AutoSize = True
        Me.lblDateAddedValue.Location = New System.Drawing.Point(140, 124)
        Me.lblDateAddedValue.Name = "lblDateAddedValue"
        Me.lblDateAddedValue.Size = New System.Drawing.Size(0, 13)
        Me.lblDateAddedValue.TabIndex = 19
        '
        'lblDateAdded
        '
        Me.lblDateAdded.AutoSize = True
        Me.lblDateAdded.Location = New System.Drawing.Point(42, 124)
        Me.lblDateAdded.Name = "lblDateAdded"
        Me.lblDateAdded.Size = New System.Drawing.Size(64, 13)
        Me.lblDateAdded.TabIndex = 18
        Me.lblDateAdded.Text = "Date Added"
        '
        'lblTruckPlate
        '
        Me.lblTruckPlate.AutoSize = True
        Me.lblTruckPlate.Location = New System.Drawing.Point(42, 38)
        Me.lblTruckPlate.Name = "lblTruckPlate"
        Me.lblTruckPlate.Size = New System.Drawing.Size(66, 13)
        Me.lblTruckPlate.TabIndex = 17
        Me.lblTruckPlate.Text = "Tag Number"
        '
        'lblTruckName
        '
        Me.lblTruckName.AutoSize = True
        Me.lblTruckName.Location = New System.Drawing.Point(42, 64)
        Me.lblTruckName.Name = "lblTruckName"
        Me.lblTruckName.Size = New System.Drawing.Size(85, 13)
        Me.lblTruckName.TabIndex = 16
        Me.lblTruckName.Text = "Tare Description"
        '
        'txtTareName
        '
        Me.txtTareName.Location = New System.Drawing.Point(143, 35)
        Me.txtTareName.Name = "txtTareName"
        Me.txtTareName.Size = New System.Drawing.Size(100, 20)
        Me.txtTareName.TabIndex = 0
        '
        'txtTareDescription
        '
        Me.txtTareDescription.Location = New System.Drawing.Point(143, 61)
        Me.txtTareDescription.Name = "txtTareDescription"
        Me.txtTareDescription.Size = New System.Drawing.Size(180, 20)
        Me.txtTareDescription.TabIndex = 1
        '
        'cmdSetReceivingMode
        '
        Me.cmdSetReceivingMode.Location = New System.Drawing.Point(286, 364)
        Me.cmdSetReceivingMode.Name = "cmdSetReceivingMode"
        Me.cmdSetReceivingMode.Size = New System.Drawing.Size(134, 36)
        Me.cmdSetReceivingMode.TabIndex = 62
        Me.cmdSetReceivingMode.Text = "Receiving: Truck Loaded"
        Me.cmdSetReceivingMode.UseVisualStyleBackColor = True
        '
        'cmdCancelTareSelectTouch
        '
        Me.cmdCancelTareSelectTouch.Location = New System.Drawing.Point(12, 400)
        Me.cmdCancelTareSelectTouch.Name = "cmdCancelTareSelectTouch"
        Me.cmdCancelTareSelectTouch.Size = New System.Drawing.Size(134, 36)
        Me.cmdCancelTareSelectTouch.TabIndex = 63
        Me.cmdCancelTareSelectTouch.Text = "Cancel"
        Me.cmdCancelTareSelectTouch.UseVisualStyleBackColor = True
        '
        'cmdSetSellingMode
        '
        Me.cmdSetSellingMode.Location = New System.Drawing.Point(286, 400)
        Me.cmdSetSellingMode.Name = "cmdSetSellingMode"
        Me.cmdSetSellingMode.Size = New System.Drawing.Size(134, 36)
        Me.cmdSetSellingMode.TabIndex = 64
        Me.cmdSetSellingMode.Text = "Selling: Truck Loaded"
        Me.cmdSetSellingMode.UseVisualStyleBackColor = True
        '
        'cmdSearchTares
        '
        Me.cmdSearchTares.Location = New System.Drawing.Point(273, 25)
        Me.cmdSearchTares.Name = "cmdSearchTares"
        Me.cmdSearchTares.Size = New System.Drawing.Size(66, 45)
        Me.cmdSearchTares.TabIndex = 65
        Me.cmdSearchTares.Text = "Search"
        Me.cmdSearchTares.UseVisualStyleBackColor = True
        '
        'cmdEditSelectedTare
        '
        Me.cmdEditSelectedTare.Location = New System.Drawing.Point(12, 364)
        Me.cmdEditSelectedTare.Name = "cmdEditSelectedTare"
        Me.cmdEditSelectedTare.Size = New System.Drawing.Size(134, 36)
        Me.cmdEditSelectedTare.TabIndex = 66
        Me.cmdEditSelectedTare.Text = "Edit Selected"
        Me.cmdEditSelectedTare.UseVisualStyleBackColor = True
        '
        'cmdSetReceivingModeNoTare
        '
        Me.cmdSetReceivingModeNoTare.Location = New System.Drawing.Point(149, 400)
        Me.cmdSetReceivingModeNoTare.Name = "cmdSetReceivingModeNoTare"
        Me.cmdSetReceivingModeNoTare.Size = New System.Drawing.Size(134, 36)
        Me.cmdSetReceivingModeNoTare.TabIndex = 67
        Me.cmdSetReceivingModeNoTare.Text = "Selling: Truck Empty"
        Me.cmdSetReceivingModeNoTare.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UID, Me.POSCustomerListID, Me.AllowAutoUpdate, Me.DontAttachToCustomer, Me.DteRecorded, Me.LicensePlate, Me.TheTareName, Me.TareValue})
        Me.DataGridView1.Location = New System.Drawing.Point(38, 85)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(400, 269)
        Me.DataGridView1.TabIndex = 68
        '
        'UID
        '
        Me.UID.DataPropertyName = "UID"
        Me.UID.HeaderText = "UID"
        Me.UID.Name = "UID"
        Me.UID.ReadOnly = True
        Me.UID.Visible = False
        Me.UID.Width = 51
        '
        'POSCustomerListID
        '
        Me.POSCustomerListID.DataPropertyName = "CustomerListID"
        Me.POSCustomerListID.HeaderText = "POSCustomerListID"
        Me.POSCustomerListID.Name = "POSCustomerListID"
        Me.POSCustomerListID.ReadOnly = True
        Me.POSCustomerListID.Visible = False
        Me.POSCustomerListID.Width = 125
        '
        'AllowAutoUpdate
        '
        Me.AllowAutoUpdate.DataPropertyName = "AllowAutoUpdate"
        Me.AllowAutoUpdate.FalseValue = "False"
        Me.AllowAutoUpdate.HeaderText = "AllowAutoUpdate"
        Me.AllowAutoUpdate.Name = "AllowAutoUpdate"
        Me.AllowAutoUpdate.ReadOnly = True
        Me.AllowAutoUpdate.TrueValue = "True"
        Me.AllowAutoUpdate.Visible = False
        Me.AllowAutoUpdate.Width = 95
        '
        'DontAttachToCustomer
        '
        Me.DontAttachToCustomer.DataPropertyName = "DontAttachToCustomer"
        Me.DontAttachToCustomer.HeaderText = "DontAttachToCustomer"
        Me.DontAttachToCustomer.Name = "DontAttachToCustomer"
        Me.DontAttachToCustomer.ReadOnly = True
        Me.DontAttachToCustomer.Visible = False
        '
        'DteRecorded
        '
        Me.DteRecorded.DataPropertyName = "DteRecorded"
        Me.DteRecorded.HeaderText = "DteRecorded"
        Me.DteRecorded.Name = "DteRecorded"
        Me.DteRecorded.ReadOnly = True
        Me.DteRecorded.Visible = False
        Me.DteRecorded.Width = 96
        '
        'LicensePlate
        '
        Me.LicensePlate.DataPropertyName = "LicensePlate"
        Me.LicensePlate.HeaderText = "Tag Number"
        Me.LicensePlate.Name = "LicensePlate"
        Me.LicensePlate.ReadOnly = True
        Me.LicensePlate.Width = 75
        '
        'TheTareName
        '
        Me.TheTareName.DataPropertyName = "Name"
        Me.TheTareName.HeaderText = "Description"
        Me.TheTareName.Name = "TheTareName"
        Me.TheTareName.ReadOnly = True
        Me.TheTareName.Width = 140
        '
        'TareValue
        '
        Me.TareValue.DataPropertyName = "TareValue"
        Me.TareValue.HeaderText = "Tare Value"
        Me.TareValue.Name = "TareValue"
        Me.TareValue.ReadOnly = True
        Me.TareValue.Width = 75
        '
        'frmStoredTares
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(483, 446)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpAddNewTare)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.cmdSetReceivingModeNoTare)
        Me.Controls.Add(Me.cmdEditSelectedTare)
        Me.Controls.Add(Me.cmdSetSellingMode)
        Me.Controls.Add(Me.cmdCancelTareSelectTouch)
        Me.Controls.Add(Me.cmdSetReceivingMode)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.txtTare)
        Me.Controls.Add(Me.cmdSearchTares)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStoredTares"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Stored Tares"
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAddNewTare.ResumeLayout(False)
        Me.grpAddNewTare.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTare As System.Windows.Forms.TextBox
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents grpAddNewTare As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSetTare As System.Windows.Forms.Button
    Friend WithEvents lblTareValue As System.Windows.Forms.Label
    Friend WithEvents txtTareValue As System.Windows.Forms.TextBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblDateAddedValue As System.Windows.Forms.Label
    Friend WithEvents lblDateAdded As System.Windows.Forms.Label
    Friend WithEvents lblTruckPlate As System.Windows.Forms.Label
    Friend WithEvents lblTruckName As System.Windows.Forms.Label
    Friend WithEvents txtTareName As System.Windows.Forms.TextBox
    Friend WithEvents txtTareDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtTareID As System.Windows.Forms.TextBox
    Friend WithEvents chkAllowAutoUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSetReceivingMode As System.Windows.Forms.Button
    Friend WithEvents cmdCancelTareSelectTouch As System.Windows.Forms.Button
    Friend WithEvents cmdSetSellingMode As System.Windows.Forms.Button
    Friend WithEvents cmdSearchTares As System.Windows.Forms.Button
    Friend WithEvents cmdEditSelectedTare As System.Windows.Forms.Button
    Friend WithEvents cmdSetReceivingModeNoTare As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents TareName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdDeleteTare As System.Windows.Forms.Button
    Friend WithEvents chkDontAttachToCustomer As System.Windows.Forms.CheckBox
    Friend WithEvents UID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents POSCustomerListID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AllowAutoUpdate As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DontAttachToCustomer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DteRecorded As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LicensePlate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TheTareName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TareValue As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
