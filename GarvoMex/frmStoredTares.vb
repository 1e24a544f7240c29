''' <summary>
''' Lets the user look up trucks and their stored tare weights in a local SQLite database, then
''' either pick one for the rest of the application to use or add, edit and delete them. The
''' constructor records the mode, the customer and a plate to pre-select. Load decides which
''' controls show, then SearchForTare fills the grid with each truck and its most recent tare
''' reading. A row click or one of the mode buttons runs SelectChosenTare, which either loads the
''' row into the edit group (Edit mode) or copies it into the shared gPromptedTareValue, sets
''' FunctionSuccess and hides the form. Saves go through SaveTareValue, which writes the Trucks row
''' and then appends a new TruckTares reading, so older readings stay and the grid shows the newest.
''' </summary>
Public Class frmStoredTares
    ''' <summary>
    ''' Set True only when SelectChosenTare has stored a tare in gPromptedTareValue. Set False when
    ''' the user declines an expired tare or the selection throws. Like any Boolean field it starts
    ''' False.
    ''' </summary>
    Public FunctionSuccess As Boolean
    ''' <summary>
    ''' Compared as exact strings: "Edit", "SelectAdd", or any other value, which means select only.
    ''' </summary>
    Dim FormMode As String
    Private WithEvents ITEMtimer As Timer
    Dim gTareScreenUp As Boolean
    Dim ReadingScale As Boolean
    ''' <summary>
    ''' With no search text, this filters the grid to this customer's trucks plus those stored with
    ''' CustomerListID 0. New trucks get this value unless they are marked not to attach. The
    ''' default 0 lists only the unattached trucks.
    ''' </summary>
    Dim CustomerListID As Long
    ''' <summary>
    ''' Trimmed in Load and compared exactly against each row's LicensePlate to pre-select one row.
    ''' </summary>
    Dim PreSelectTare As String

    ''' <summary>
    ''' Pairs an id with display text. ToString returns the text, so a list control that shows items
    ''' through ToString displays Value rather than the type name.
    ''' </summary>
    Private Class DataItem
        Private _id As String
        Private _value As String

        Public Sub New(ByVal id As String, ByVal value As String)
            _id = id
            _value = value
        End Sub

        Public ReadOnly Property ID() As String
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return _value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    ''' <summary>
    ''' Reading Me.Handle here creates the window handle before the form is shown, so
    ''' APP_Globals.TruckTareHandle is valid as soon as the constructor returns.
    ''' </summary>
    Public Sub New(ByVal inFormMode As String, Optional ByVal inCustomerListID As Long = 0, Optional ByVal inPreSelectTare As String = "")
        InitializeComponent()

        FormMode = inFormMode
        CustomerListID = inCustomerListID
        PreSelectTare = inPreSelectTare
        APP_Globals.TruckTareHandle = Me.Handle
    End Sub

    Private Sub frmStoredTares_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Edit and SelectAdd both offer Add. Every mode except Edit switches to a fixed single
            ' border, while Edit keeps the border set in the designer.
            If FormMode = "Edit" Then
                cmdAdd.Visible = True
            ElseIf FormMode = "SelectAdd" Then
                cmdAdd.Visible = True
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            Else
                cmdAdd.Visible = False
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            End If

            If APP_Globals.LicAllowsTruckScaleFeatures = True Then
                chkAllowAutoUpdate.Visible = True
                chkDontAttachToCustomer.Visible = True
            Else
                chkAllowAutoUpdate.Visible = False
                chkDontAttachToCustomer.Visible = False
            End If

            ' In Mixed scale mode outside Edit, the user must press one of the three mode buttons
            ' to choose a tare, and CellClick then skips direct selection. Edit mode also hides
            ' the touch cancel button.
            If getAppSetting("TruckScaleMode") = "Mixed" And FormMode <> "Edit" Then
                cmdSetReceivingMode.Visible = True
                cmdSetSellingMode.Visible = True
                cmdSetReceivingModeNoTare.Visible = True
            Else
                If FormMode = "Edit" Then
                    cmdCancelTareSelectTouch.Visible = False
                End If
                cmdSetReceivingMode.Visible = False
                cmdSetSellingMode.Visible = False
                cmdSetReceivingModeNoTare.Visible = False
            End If

            ' The setting text is converted to Boolean for this comparison. Any exception in Load
            ' goes to the empty Catch, which skips the remaining steps, including the first
            ' search.
            If getAppSetting("AllowManualTares") = True Then
                txtTareValue.ReadOnly = False
            Else
                txtTareValue.ReadOnly = True
            End If

            ' Empty search text makes SearchForTare apply the customer filter. The pre-select
            ' plate then picks the matching row.
            SearchForTare(String.Empty, Trim(PreSelectTare))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds one query over Trucks that adds the latest tare value and date as columns, filters by
    ''' plate text or by customer, and binds the result to the grid. If a plate is given, it then
    ''' selects the first row whose plate matches it exactly.
    ''' </summary>
    Private Sub SearchForTare(searchText As String, Optional inPreSelectTare As String = "")
        Dim sqlConnection1 As SQLite.SQLiteConnection = Nothing
        Try
            Dim sqlQuery As New Text.StringBuilder
            Dim DBPath As String = getAppSetting("DBPath")
            Dim TareSortOrder As String = getAppSetting("TareSortOrder")

            sqlQuery.Append("SELECT UID, Name, CustomerListID, LicensePlate, AllowAutoUpdate, DontAttachToCustomer, ")
            ' Both subqueries take the newest TruckTares row by DteRecorded, so the value and the
            ' date come from the same reading. A truck with no readings gets NULL in both columns.
            ' Which row counts as newest depends on how the stored DteRecorded values order.
            sqlQuery.Append("(SELECT TareValue FROM TruckTares WHERE TruckTares.TrucksUID = Trucks.UID ORDER BY TruckTares.DteRecorded DESC LIMIT 1) AS TareValue, ")
            sqlQuery.Append("(SELECT DteRecorded FROM TruckTares WHERE TruckTares.TrucksUID = Trucks.UID ORDER BY TruckTares.DteRecorded DESC LIMIT 1) AS DteRecorded ")
            sqlQuery.Append("FROM Trucks ")
            If searchText <> String.Empty Then
                ' Searching by plate drops the customer filter and matches the text anywhere in
                ' the plate. For example, "AB1" matches "XAB12". A % or _ in the user's text still
                ' acts as a LIKE wildcard.
                sqlQuery.Append("WHERE LicensePlate LIKE '%' || @SearchText || '%' ")
            Else
                ' CustomerListID is a Long, so only digits go into the text. For example, 42 gives
                ' WHERE (CustomerListID = 42 OR CustomerListID = 0).
                sqlQuery.AppendFormat("WHERE (CustomerListID = {0} OR CustomerListID = 0) ", CustomerListID.ToString)
            End If

            ' GROUP BY UID keeps one row per truck. NOCASE sorts plates without regard to ASCII
            ' letter case.
            sqlQuery.Append("GROUP BY UID ORDER BY LicensePlate COLLATE NOCASE ") 'Dont order by TareSortOrder, its actually what column is clicked

            Dim ds As New DataSet
            sqlConnection1 = New SQLite.SQLiteConnection()
            sqlConnection1.ConnectionString = "Data Source=" + DBPath
            sqlConnection1.Open()
            Dim objAdapter1 As New SQLite.SQLiteDataAdapter(sqlQuery.ToString, sqlConnection1)
            If searchText <> String.Empty Then
                ' The parameter is added only when the query text actually refers to @SearchText.
                objAdapter1.SelectCommand.Parameters.AddWithValue("@SearchText", searchText)
            End If
            objAdapter1.Fill(ds, "Trucks")
            ' DataMember must match the table name "Trucks" given to Fill, or the grid binds to
            ' nothing.
            DataGridView1.DataSource = ds
            DataGridView1.DataMember = "Trucks"

            sqlConnection1.Close()
            sqlConnection1.Dispose()

            ' The comparison is case-sensitive and stops at the first match. A NULL plate becomes
            ' an empty string and never matches. Only the selection is set, not CurrentCell.
            If inPreSelectTare <> String.Empty Then
                For x As Integer = 0 To DataGridView1.Rows.Count - 1
                    If (DataGridView1.Rows(x).Cells("LicensePlate").Value.ToString = inPreSelectTare) Then
                        DataGridView1.Rows(x).Selected = True
                        Exit For
                    End If
                Next
            End If

            DataGridView1.AutoResizeColumns()

        Catch ex As Exception
            ' On failure the grid keeps whatever it was bound to before.
            WriteErrorLog(Now.ToString & " --- frmSelectTruck.Load() --- " & ex.Message)
            If sqlConnection1 IsNot Nothing Then sqlConnection1.Dispose()
        End Try
    End Sub

    Private Sub cmdSearchTares_Click(sender As System.Object, e As System.EventArgs) Handles cmdSearchTares.Click
        ' Empty text after Trim brings back the customer-filtered listing.
        SearchForTare(Trim(txtTare.Text), "")
    End Sub

    Private Sub txtTare_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtTare.KeyPress
        ' Chr(13) is the Enter key, so pressing Enter searches the same way the button does.
        If e.KeyChar = Chr(13) Then
            SearchForTare(Trim(txtTare.Text), "")
        End If
    End Sub

    ''' <summary>
    ''' Checks that the plate typed in txtTare is not already used by any truck before it opens the
    ''' add group. The check uses the untrimmed text.
    ''' </summary>
    Private Sub cmdAdd_Click(sender As System.Object, e As System.EventArgs) Handles cmdAdd.Click
        If txtTare.Text <> String.Empty Then
            Dim sqlConnection1 As SQLite.SQLiteConnection
            Dim sqlQuery As String
            Try
                Dim DBPath As String = getAppSetting("DBPath")
                sqlConnection1 = New SQLite.SQLiteConnection()
                sqlConnection1.ConnectionString = "Data Source=" + DBPath
                sqlConnection1.Open()

                sqlQuery = "SELECT COUNT(Trucks.UID) FROM Trucks WHERE Trucks.LicensePlate = @LicensePlate"
                Dim sqlcommand1 = sqlConnection1.CreateCommand
                sqlcommand1.CommandText = sqlQuery
                sqlcommand1.Parameters.AddWithValue("@LicensePlate", txtTare.Text)
                ' COUNT comes back as a 64-bit integer and is narrowed to Long.
                Dim CountOfEffectedRecords As Long = sqlcommand1.ExecuteScalar

                sqlcommand1.Dispose()
                sqlConnection1.Close()

                If CountOfEffectedRecords > 0 Then
                    MsgBox("This tare is in use already, please choose a new key name for this tare, they must be unique.", MsgBoxStyle.OkOnly, "GarvoMex")
                    txtTare.Focus()
                Else
                    grpAddNewTare.Visible = True
                    txtTareName.Text = txtTare.Text
                    ' "-1" tells SaveTareValue to insert a new truck instead of updating one.
                    txtTareID.Text = -1
                    ' New tares start with auto-update on. The don't-attach box keeps its current
                    ' state.
                    chkAllowAutoUpdate.Checked = True
                End If
            Catch ex As Exception
                WriteErrorLog(Now.ToString & " --- frmSelectTruck.Load() --- " & ex.Message)
            End Try
        Else
            MsgBox("Enter the name of the tare you wish to add.", MsgBoxStyle.OkOnly, "GarvoMex")
            txtTare.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Needs exactly one selected row and logs anything else. In Edit mode it loads the row into
    ''' the edit group. Otherwise it checks the tare's age: DaysTillTareExpires 0 turns expiry off.
    ''' With a limit of 30, a reading 29 days old is accepted silently, while one 30 days old asks
    ''' the user first.
    ''' </summary>
    Private Sub SelectChosenTare()
        Try

            If DataGridView1.SelectedRows.Count = 1 Then
                Dim row As DataGridViewRow
                ' The empty loop only assigns row, leaving it set to the single selected row.
                For Each row In DataGridView1.SelectedRows
                Next

                If Not row Is Nothing Then
                    ' The setting text is converted to Integer. Non-numeric text throws into the
                    ' Catch, which clears the shared tare and shows the error message.
                    Dim gDaysTill As Integer = getAppSetting("DaysTillTareExpires")

                    If FormMode = "Edit" Then
                        grpAddNewTare.Visible = True
                        ' Any UID other than "-1" in txtTareID makes SaveTareValue update the row
                        ' instead of inserting.
                        txtTareID.Text = row.Cells("UID").Value
                        txtTareName.Text = row.Cells("LicensePlate").Value.ToString
                        txtTareDescription.Text = row.Cells("TheTareName").Value.ToString
                        ' A truck with no readings has a NULL TareValue and date, which show as
                        ' empty text.
                        txtTareValue.Text = row.Cells("TareValue").Value.ToString
                        lblDateAddedValue.Text = row.Cells("DteRecorded").Value.ToString

                        ' Only a stored value of 1 checks the box. NULL and every other value
                        ' leave it clear.
                        If row.Cells("AllowAutoUpdate").Value IsNot DBNull.Value Then
                            If row.Cells("AllowAutoUpdate").Value = 1 Then
                                chkAllowAutoUpdate.Checked = True
                            Else
                                chkAllowAutoUpdate.Checked = False
                            End If
                        Else
                            chkAllowAutoUpdate.Checked = False
                        End If

                        If row.Cells("DontAttachToCustomer").Value IsNot DBNull.Value Then
                            If row.Cells("DontAttachToCustomer").Value = 1 Then
                                chkDontAttachToCustomer.Checked = True
                            Else
                                chkDontAttachToCustomer.Checked = False
                            End If
                        Else
                            chkDontAttachToCustomer.Checked = False
                        End If
                    Else
                        ' DateDiff counts calendar-day boundaries. When expiry is on and the truck
                        ' has no reading, the NULL date cannot convert, so the Catch runs. OrElse
                        ' skips that conversion when the limit is 0.
                        If gDaysTill = 0 OrElse DateDiff(DateInterval.Day, row.Cells("DteRecorded").Value, Now.Date) < gDaysTill Then
                            gPromptedTareValue.TareDescription = row.Cells("TheTareName").Value.ToString
                            gPromptedTareValue.TareValue = row.Cells("TareValue").Value.ToString
                            gPromptedTareValue.TareRecordedDate = row.Cells("DteRecorded").Value.ToString
                            gPromptedTareValue.UniqueLookUp = row.Cells("LicensePlate").Value.ToString
                            gPromptedTareValue.CustomerListID = row.Cells("POSCustomerListID").Value

                            If row.Cells("AllowAutoUpdate").Value IsNot DBNull.Value Then
                                If row.Cells("AllowAutoUpdate").Value = 1 Then
                                    gPromptedTareValue.AllowAutoUpdate = True
                                Else
                                    gPromptedTareValue.AllowAutoUpdate = False
                                End If
                            Else
                                gPromptedTareValue.AllowAutoUpdate = False
                            End If

                            If row.Cells("DontAttachToCustomer").Value IsNot DBNull.Value Then
                                If row.Cells("DontAttachToCustomer").Value = 1 Then
                                    gPromptedTareValue.DontAttachToCustomer = True
                                Else
                                    gPromptedTareValue.DontAttachToCustomer = False
                                End If
                            Else
                                gPromptedTareValue.DontAttachToCustomer = False
                            End If



                            gPromptedTareValue.UID = row.Cells("UID").Value
                            ' gPromptedTareValue now holds every field read from this row.
                            FunctionSuccess = True
                        ElseIf MsgBox("The tare has expired, are you sure you want to use this reading? If not, you can cancel this selection box, Hold the receipt, and update the tare.", MsgBoxStyle.YesNo, "Ability Scale") = MsgBoxResult.No Then
                            gPromptedTareValue.Clear()
                            DataGridView1.ClearSelection()
                            FunctionSuccess = False
                        Else
                            gPromptedTareValue.TareDescription = row.Cells("TheTareName").Value.ToString
                            gPromptedTareValue.TareValue = row.Cells("TareValue").Value.ToString
                            gPromptedTareValue.TareRecordedDate = row.Cells("DteRecorded").Value.ToString
                            gPromptedTareValue.UniqueLookUp = row.Cells("LicensePlate").Value.ToString
                            gPromptedTareValue.CustomerListID = row.Cells("POSCustomerListID").Value
                            gPromptedTareValue.UID = row.Cells("UID").Value

                            If row.Cells("AllowAutoUpdate").Value IsNot DBNull.Value Then
                                If row.Cells("AllowAutoUpdate").Value = 1 Then
                                    gPromptedTareValue.AllowAutoUpdate = True
                                Else
                                    gPromptedTareValue.AllowAutoUpdate = False
                                End If
                            Else
                                gPromptedTareValue.AllowAutoUpdate = False
                            End If

                            If row.Cells("DontAttachToCustomer").Value IsNot DBNull.Value Then
                                If row.Cells("DontAttachToCustomer").Value = 1 Then
                                    gPromptedTareValue.DontAttachToCustomer = True
                                Else
                                    gPromptedTareValue.DontAttachToCustomer = False
                                End If
                            Else
                                gPromptedTareValue.DontAttachToCustomer = False
                            End If

                            FunctionSuccess = True
                        End If
                        ' Runs in all three non-Edit branches, so the form also hides after a
                        ' declined tare, with FunctionSuccess False.
                        Me.Hide()
                    End If
                Else
                    WriteErrorLog(Now.ToString & " --- frmSelectTruck.lstSelectATruck.Click --- Selected Row is nothing")
                End If
            Else
                WriteErrorLog(Now.ToString & " --- frmSelectTruck.lstSelectATruck.Click --- More than one Row is selected")
            End If

        Catch ex As Exception
            ' Any failure, such as a NULL cell that cannot convert, resets the shared tare so the
            ' caller does not get a partly filled value.
            WriteErrorLog(Now.ToString & " --- frmSelectTruck.lstSelectATruck.Click --- " & ex.Message)
            gPromptedTareValue.Clear()
            DataGridView1.ClearSelection()
            MsgBox("Error Finding a valid tare value for this truck.")
            FunctionSuccess = False
        End Try
    End Sub

    ''' <summary>
    ''' A row click selects a tare unless Mixed mode outside Edit requires a button. A header click
    ''' (RowIndex -1) on columns 1 to 3 stores a sort setting, and other headers are ignored.
    ''' Exceptions are swallowed.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Try
            If e.RowIndex > -1 Then
                If getAppSetting("TruckScaleMode") = "Mixed" And FormMode <> "Edit" Then
                    'Do Nothing, buttons must be clicked
                Else
                    SelectChosenTare()
                End If
            ElseIf e.RowIndex = -1 Then
                If e.ColumnIndex = 1 Then
                    setAppSetting("TareSortOrder", "Trucks.Name")
                ElseIf e.ColumnIndex = 2 Then
                    setAppSetting("TareSortOrder", "Trucks.LicensePlate")
                ElseIf e.ColumnIndex = 3 Then
                    setAppSetting("TareSortOrder", "TruckTares.TareValue")
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Empties the edit fields and hides the group. The two checkboxes keep their state.
    ''' </summary>
    Private Sub ClearEditForm()
        txtTareName.Text = String.Empty
        txtTareDescription.Text = String.Empty
        txtTareValue.Text = String.Empty
        lblDateAddedValue.Text = String.Empty
        txtTareID.Text = String.Empty
        grpAddNewTare.Visible = False
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ClearEditForm()
    End Sub

    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        Try
            ' The plate is kept before ClearEditForm empties the textbox, so the grid can be
            ' searched and the saved row re-selected afterwards.
            Dim LastName As String = txtTareName.Text
            ' TareUniqueID is ByRef, so after an insert VB copies the new row id back into
            ' txtTareID.Text. ClearEditForm then empties it.
            If SaveTareValue(txtTareName.Text, txtTareDescription.Text, chkAllowAutoUpdate.Checked, _
                             txtTareValue.Text, txtTareID.Text, chkDontAttachToCustomer.Checked) Then
                ClearEditForm()
                ' Searching by the saved plate lists the truck even when it falls outside the
                ' customer filter, and pre-selects it.
                SearchForTare(Trim(LastName), Trim(LastName))
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new truck when TareUniqueID is "-1", and otherwise updates that truck. Either way
    ''' it then appends a TruckTares reading with the given value and the current time. It returns
    ''' False on a duplicate plate or any error. The writes are separate statements, so if a later
    ''' write fails, the earlier ones stay and the result is False.
    ''' </summary>
    Private Function SaveTareValue(TareName As String, TareDescription As String, AllowUpdates As Boolean, _
                                   TareValueToSave As String, ByRef TareUniqueID As String, DontAttachToCustome As Boolean) As Boolean
        Dim sqlConnection1 As SQLite.SQLiteConnection = Nothing
        Dim sqlcommand1 As SQLite.SQLiteCommand = Nothing
        Try
            Dim DBPath As String = getAppSetting("DBPath")
            sqlConnection1 = New SQLite.SQLiteConnection()
            sqlConnection1.ConnectionString = "Data Source=" + DBPath
            sqlConnection1.Open()

            Dim sqlQuery As String
            sqlcommand1 = sqlConnection1.CreateCommand

            If TareUniqueID = "-1" Then 'Make a new truck
                ' Checks again here because txtTareName may have been edited after cmdAdd checked
                ' txtTare.
                sqlQuery = "SELECT COUNT(UID) FROM Trucks WHERE LicensePlate = @LicensePlate"
                sqlcommand1.CommandText = sqlQuery
                sqlcommand1.Parameters.AddWithValue("@LicensePlate", TareName)
                Dim CountOfEffectedRecords As Long = sqlcommand1.ExecuteScalar
                If Not CountOfEffectedRecords > 0 Then
                    sqlQuery = "INSERT INTO Trucks (Name, LicensePlate, DteAdded, CustomerListID, AllowAutoUpdate, DontAttachToCustomer) VALUES (@Name, @LicensePlate, @DteAdded, @CustomerListID, @AllowAutoUpdate, @DontAttachToCustomer)"
                    sqlcommand1.CommandText = sqlQuery
                    sqlcommand1.Parameters.Clear()
                    sqlcommand1.Parameters.AddWithValue("@Name", TareDescription)
                    sqlcommand1.Parameters.AddWithValue("@LicensePlate", TareName)
                    ' DteAdded uses the current culture's Now.ToString, unlike DteRecorded, which
                    ' uses FormatTextDate.
                    sqlcommand1.Parameters.AddWithValue("@DteAdded", Now.ToString)

                    If AllowUpdates = True Then
                        sqlcommand1.Parameters.AddWithValue("@AllowAutoUpdate", 1)
                    Else
                        sqlcommand1.Parameters.AddWithValue("@AllowAutoUpdate", 0)
                    End If

                    ' An unattached truck is stored with CustomerListID 0, which SearchForTare's
                    ' default filter includes for every customer.
                    If DontAttachToCustome = True Then 'If register has tares that arent associated with customers...
                        sqlcommand1.Parameters.AddWithValue("@DontAttachToCustomer", 1)
                        sqlcommand1.Parameters.AddWithValue("@CustomerListID", 0)
                    Else
                        sqlcommand1.Parameters.AddWithValue("@DontAttachToCustomer", 0)
                        sqlcommand1.Parameters.AddWithValue("@CustomerListID", CustomerListID)
                    End If


                    sqlcommand1.ExecuteNonQuery()
                    ' last_insert_rowid returns the rowid of the latest insert on this connection.
                    ' The same command is reused with its parameters cleared.
                    sqlQuery = "SELECT last_insert_rowid();"
                    sqlcommand1.CommandText = sqlQuery
                    sqlcommand1.Parameters.Clear()
                    TareUniqueID = Convert.ToString(sqlcommand1.ExecuteScalar)
                Else
                    ' This path cleans up itself because Return skips the disposal at the end of
                    ' the Try.
                    sqlcommand1.Dispose()
                    sqlConnection1.Close()
                    sqlConnection1.Dispose()
                    MsgBox("This tare already exists", MsgBoxStyle.OkOnly, "Can not add tare")
                    Return False
                End If

            Else 'Allready in side db, update
                ' An update leaves CustomerListID as it was and overwrites DteAdded with the
                ' current time. The flags are read from the checkboxes, which cmdSave also passes
                ' as the parameters.
                sqlQuery = "UPDATE Trucks SET Name = @Name, LicensePlate = @LicensePlate, DteAdded = @DteAdded, AllowAutoUpdate = @AllowAutoUpdate, DontAttachToCustomer = @DontAttachToCustomer WHERE UID = @UID"
                sqlcommand1.CommandText = sqlQuery
                sqlcommand1.Parameters.Clear()
                sqlcommand1.Parameters.AddWithValue("@Name", TareDescription)
                sqlcommand1.Parameters.AddWithValue("@LicensePlate", TareName)
                sqlcommand1.Parameters.AddWithValue("@DteAdded", Now.ToString)
                sqlcommand1.Parameters.AddWithValue("@UID", TareUniqueID)
                If chkAllowAutoUpdate.Checked = True Then
                    sqlcommand1.Parameters.AddWithValue("@AllowAutoUpdate", 1)
                Else
                    sqlcommand1.Parameters.AddWithValue("@AllowAutoUpdate", 0)
                End If

                If chkDontAttachToCustomer.Checked = True Then
                    sqlcommand1.Parameters.AddWithValue("@DontAttachToCustomer", 1)
                Else
                    sqlcommand1.Parameters.AddWithValue("@DontAttachToCustomer", 0)
                End If

                sqlcommand1.ExecuteNonQuery()
            End If

            ' Every save adds a reading, even an edit that leaves the value unchanged. The new
            ' reading becomes the one the grid shows. An empty value is stored as empty text.
            sqlQuery = "INSERT INTO TruckTares (TrucksUID, TareValue, DteRecorded) VALUES (@TrucksUID, @TareValue, @DteRecorded)"
            sqlcommand1.CommandText = sqlQuery
            sqlcommand1.Parameters.Clear()
            sqlcommand1.Parameters.AddWithValue("@TrucksUID", TareUniqueID)
            sqlcommand1.Parameters.AddWithValue("@TareValue", TareValueToSave)
            sqlcommand1.Parameters.AddWithValue("@DteRecorded", FormatTextDate(Now, True))
            sqlcommand1.ExecuteNonQuery()

            sqlcommand1.Dispose()
            sqlConnection1.Close()
            sqlConnection1.Dispose()

            Return True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- QBPOSAddon.frmStoredTares.SaveTareValue() --- " & ex.Message)
            If sqlcommand1 IsNot Nothing Then sqlcommand1.Dispose()
            If sqlConnection1 IsNot Nothing Then sqlConnection1.Dispose()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Raises RWCurrent to at least 1 and waits while pumping messages. It then reads a stable
    ''' weight from the shared scale and shows it as the tare value.
    ''' </summary>
    Private Sub cmdSetTare_Click(sender As System.Object, e As System.EventArgs) Handles cmdSetTare.Click
        Try
            Dim weight As Decimal
            If RWCurrent < 1 Then
                RWCurrent += 1
            End If
            Dim StartTime As Date = Now
            ' DateDiff counts whole-second boundaries, so the loop ends when the count reaches 8,
            ' after about eight seconds. DoEvents keeps the form responsive, so other clicks can
            ' run during the wait.
            Do While DateDiff(DateInterval.Second, StartTime, Now) <= 7
                Threading.Thread.Sleep(200) 'Slow down the spinning
                Application.DoEvents()
            Loop
            ' StableWeightTimeout is converted with CInt. Any failure is logged and leaves
            ' txtTareValue unchanged.
            weight = ScaleManagment.ReadSharedScaleWeight(True, CInt(getAppSetting("StableWeightTimeout")))
            txtTareValue.Text = weight.ToString
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- QBPOSAddon.frmEditTruck.cmdSetTare_Click() --- " & ex.Message)
        End Try
    End Sub

    Public Sub ITEMtimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ITEMtimer.Tick
    End Sub

    ''' <summary>
    ''' The scale mode is set before selection and stays set even if SelectChosenTare fails or the
    ''' tare is declined.
    ''' </summary>
    Private Sub cmdSetReceivingMode_Click(sender As System.Object, e As System.EventArgs) Handles cmdSetReceivingMode.Click
        _gTruckScaleMode = "Receiving"
        SelectChosenTare()
    End Sub
    Private Sub cmdSetReceivingModeNoTare_Click(sender As System.Object, e As System.EventArgs) Handles cmdSetReceivingModeNoTare.Click
        _gTruckScaleMode = "ReceivingNoTare"
        SelectChosenTare()
    End Sub
    Private Sub cmdSetSellingMode_Click(sender As System.Object, e As System.EventArgs) Handles cmdSetSellingMode.Click
        _gTruckScaleMode = "Selling"
        SelectChosenTare()
    End Sub

    ''' <summary>
    ''' Clears both the mode and the shared tare before hiding. FunctionSuccess keeps its previous
    ''' value.
    ''' </summary>
    Private Sub cmdCancelTareSelectTouch_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancelTareSelectTouch.Click
        _gTruckScaleMode = String.Empty
        gPromptedTareValue.Clear()
        Me.Hide()
    End Sub

    Private Sub cmdEditSelectedTare_Click(sender As System.Object, e As System.EventArgs) Handles cmdEditSelectedTare.Click
        ' Switching to Edit makes SelectChosenTare fill the edit group instead of handing the tare
        ' off. Afterwards the form is back in the mode it was in.
        Dim OpenedMode As String = FormMode
        FormMode = "Edit"
        SelectChosenTare()
        ' SelectChosenTare catches its own exceptions, so this restore always runs.
        FormMode = OpenedMode
    End Sub

    ''' <summary>
    ''' Deletes only when txtTareID is not "-1", so a new truck that has not been saved cannot be
    ''' deleted. It removes the truck and all of its readings.
    ''' </summary>
    Private Sub cmdDeleteTare_Click(sender As System.Object, e As System.EventArgs) Handles cmdDeleteTare.Click
        Try
            If txtTareID.Text <> "-1" Then
                If MsgBox("This will permanently delete this tare.", MsgBoxStyle.OkCancel, "Delete Tare?") = MsgBoxResult.Ok Then
                    Dim sqlConnection1 As SQLite.SQLiteConnection
                    Dim DBPath As String = getAppSetting("DBPath")
                    sqlConnection1 = New SQLite.SQLiteConnection()
                    sqlConnection1.ConnectionString = "Data Source=" + DBPath
                    sqlConnection1.Open()
                    Dim sqlcommand1 As SQLite.SQLiteCommand = sqlConnection1.CreateCommand

                    sqlcommand1.CommandText = "DELETE FROM Trucks WHERE UID = @UID"
                    sqlcommand1.Parameters.AddWithValue("@UID", txtTareID.Text)
                    sqlcommand1.ExecuteNonQuery()

                    ' Reuses the @UID parameter added above, so the readings belonging to the
                    ' deleted truck go with it.
                    sqlcommand1.CommandText = "DELETE FROM TruckTares WHERE TrucksUID = @UID"
                    sqlcommand1.ExecuteNonQuery()

                    sqlcommand1.Dispose()
                    sqlConnection1.Close()
                    sqlConnection1.Dispose()

                    ClearEditForm()
                    ' Refreshes the grid with whatever search text is in txtTare, or with the
                    ' customer listing if it is empty.
                    SearchForTare(Trim(txtTare.Text), "")
                End If
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- QBPOSAddon.frmStoredTares.cmdDeleteTare.Click() --- " & ex.Message)
        End Try
    End Sub

End Class
