Imports System.Data.SQLite

''' <summary>
''' Jobs 1 to 3 as the host joins the add-on: the settings button's load, the setup interview that
''' the button opens, and stored tares on the interview's Stored Tares page. Each test starts with
''' no settings folder, as on a first run.
''' </summary>
Public Class SetupJobTests

    Private Shared ReadOnly Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "AlroLor", "GarvoMex")

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so this deletion runs before each
    ''' test, not once for the class.
    ''' </summary>
    Public Sub New()
        DeleteSettingsFolder(Folder)
    End Sub

    <Fact>
    Public Sub LoadCreatesTheSettingsAndTheDatabaseAndAFirstRunOpensTheInterview()
        ' Set to True before the host starts, so the False asserted just after the load shows that
        ' the load itself cleared the flag.
        IntegratedScaleLicenseIsValid = True
        Using host = StartHost()
            Assert.False(IntegratedScaleLicenseIsValid)
            Assert.True(File.Exists(Path.Combine(Folder, "IntegratedScale.config")))
            ' A load that had to create the settings marks the run as the first one. The value is
            ' read back as the string "True".
            Assert.Equal("True", getAppSetting("FirstRun"))
            ' Every default is in the file: validating it again rebuilds nothing.
            Assert.True(ValidateAppConfig(configDirPath, configFilepath))
            ' No file under this backup name exists, neither after the load nor after the second
            ' validation.
            Assert.False(File.Exists(Path.Combine(Folder, "IntegratedScaleOld.config")))
            Using db As New SQLiteConnection("Data Source=" & Path.Combine(Folder, "IntegratedScale.db"))
                db.Open()
                ' The subquery sorts the table names and leaves out SQLite's internal tables.
                ' group_concat then joins them with commas into one string, so the whole schema is
                ' checked in one comparison.
                Dim tables = New SQLiteCommand("SELECT group_concat(name) FROM (SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' ORDER BY name)", db).ExecuteScalar()
                Assert.Equal("Schema_Version,TransactionLog,TruckTares,Trucks", tables)
                ' The load writes one row into Schema_Version, and its Version is the text "1.01".
                Assert.Equal("1.01", New SQLiteCommand("SELECT Version FROM Schema_Version", db).ExecuteScalar())
            End Using

            ' With a licence, the button's timer opens the interview of the first run.
            IntegratedScaleLicenseIsValid = True
            ' The first action sets this flag, and the pumping loop below waits on it.
            Dim opened As Boolean
            WhileShown(Of frmSetupInterview)(Sub(i)
                                                  opened = True
                                                  ' Saving and exiting the first-run interview is what
                                                  ' turns FirstRun to "False", as checked below.
                                                  i.btnSaveExit.PerformClick()
                                              End Sub,
                                              Sub()
                                                  ' Nothing presses a button here. The loop pumps the
                                                  ' message queue for up to ten seconds so the host's
                                                  ' timer can fire and show the interview, and it
                                                  ' stops as soon as the interview has been seen.
                                                  Dim deadline = Now.AddSeconds(10)
                                                  While Not opened AndAlso Now < deadline
                                                      Application.DoEvents()
                                                      Threading.Thread.Sleep(50)
                                                  End While
                                              End Sub)
            Assert.True(opened)
            Assert.Equal("False", getAppSetting("FirstRun"))
        End Using
    End Sub

    <Fact>
    Public Sub InterviewShowsTheStoredSettingsStepsThroughItsPagesAndSavesThem()
        Using host = StartHost()
            ' These values are stored before the settings button is pressed, so the interview
            ' reads them when it opens. The assertions inside then show that each one reached its
            ' control.
            setAppSetting("ScaleSearchText", "by the pound")
            setAppSetting("ScaleUOM", "lb")
            setAppSetting("TagsContainWeight", "True")
            setAppSetting("TruckScaleMode", "Mixed")
            ' An empty Boolean setting reads as unchecked, and the settings after it still load.
            setAppSetting("UseExpandedTotalPrice", "")
            setAppSetting("LookupMatchingUPC", "True")
            LicAllowsTruckScaleFeatures = True
            ' The entries are collected inside the serial settings dialog but only checked after
            ' the interview has closed.
            Dim stopBits As New List(Of String)
            InInterview(host, Sub(i)
                                  Assert.Equal("by the pound", i.WeighedItemOptions.txtSearchText.Text)
                                  Assert.Equal("lb", i.HardwareOptions.cmbScaleUoM.Text)
                                  Assert.True(i.RandomWeight.optLabelsContainWeight.Checked)
                                  Assert.True(i.RandomWeight.chkLookupMatchingUPC.Checked)
                                  Assert.Equal("Mixed", i.TruckScaleOptions.cbTruckScaleMode.SelectedItem)
                                  ' The serial settings dialog is opened from the Hardware page.
                                  ' Its stop bits list is copied, and then the dialog is cancelled
                                  ' so nothing is changed.
                                  WhileShown(Of frmEditSerialSettings)(Sub(d)
                                                                           stopBits.AddRange(d.cbStopBits.Items.Cast(Of String)())
                                                                           d.btnCancel.PerformClick()
                                                                       End Sub, Sub() i.HardwareOptions.btnEditSerialSettings.PerformClick())

                                  ' pMain holds only the page being shown. Next is pressed until
                                  ' it is disabled, and then Back is pressed once. The expected
                                  ' list therefore ends with Complete followed by License, which
                                  ' shows that Back from the last page returns to License.
                                  Dim pages As New List(Of Control) From {i.pMain.Controls(0)}
                                  While i.btnNext.Enabled
                                      i.btnNext.PerformClick()
                                      pages.Add(i.pMain.Controls(0))
                                  End While
                                  i.btnBack.PerformClick()
                                  pages.Add(i.pMain.Controls(0))
                                  Assert.Equal(New Control() {i.Welcome, i.WeighedItemOptions, i.HardwareOptions, i.RandomWeight, i.TruckScaleOptions,
                                                              i.StoredTares, i.License, i.Complete, i.License}, pages)
                                  ' No licence was granted in this test, so the License page
                                  ' offers registration and not deactivation.
                                  Assert.Contains("Un-Registered Version", i.License.lblHeaderLic.Text)
                                  Assert.True(i.License.btnRegister.Enabled)
                                  Assert.False(i.License.btnDeactivate.Enabled)

                                  i.WeighedItemOptions.ckQuantityDiscount.Checked = True
                                  ' The display text "Use Higher UoM Price" is saved as "Upper" in
                                  ' QtyDiscAction.
                                  i.WeighedItemOptions.cbAction.SelectedItem = "Use Higher UoM Price"
                                  i.HardwareOptions.cmbScaleUoM.Text = "kg"
                                  ' Choosing labels with only the item is saved as
                                  ' TagsContainWeight "None".
                                  i.RandomWeight.optLabelsContainOnlyItem.Checked = True
                                  i.TruckScaleOptions.cbTruckScaleMode.SelectedItem = "Receiving"
                                  ' A tare that is no number is told of and saved as 0.0; the settings after it are saved too.
                                  i.WeighedItemOptions.txtTare.Text = "abc"
                                  ' Every modal form except the interview is answered with OK,
                                  ' including the notice about the bad tare. Without this, Save
                                  ' and Exit would wait on that notice.
                                  WhileEachShown(Of Form)(Sub(box)
                                                              If box.Modal AndAlso TypeOf box IsNot frmSetupInterview Then box.DialogResult = DialogResult.OK
                                                          End Sub, Sub() i.btnSaveExit.PerformClick())
                                  ' A successful save closes the interview, so InInterview has
                                  ' nothing left to close.
                                  Assert.False(i.Visible)
                              End Sub)
            ' Each stop bits entry offered is one that a serial port takes.
            Assert.NotEmpty(stopBits)
            For Each entry As String In stopBits
                ' Enum.Parse throws on a name that is not a StopBits member. The SerialPort setter
                ' throws on StopBits.None. Either way, an entry the port cannot take fails the
                ' test.
                Dim port As New IO.Ports.SerialPort With {.StopBits = CType([Enum].Parse(GetType(IO.Ports.StopBits), entry), IO.Ports.StopBits)}
            Next
            ' The tare of "abc" was refused and saved as "0.0".
            Assert.Equal("0.0", getAppSetting("GlobalTare"))
            Assert.Equal("True", getAppSetting("UseQuantityDiscounts"))
            Assert.Equal("Upper", getAppSetting("QtyDiscAction"))
            Assert.Equal("kg", getAppSetting("ScaleUOM"))
            Assert.Equal("None", getAppSetting("TagsContainWeight"))
            Assert.Equal("Receiving", getAppSetting("TruckScaleMode"))
        End Using
    End Sub

    <Fact>
    Public Sub StoredTaresPageAddsFindsAndDeletesATruckWithItsTare()
        Using host = StartHost()
            InInterview(host, Sub(i)
                                  Dim tares = i.StoredTares
                                  tares.txtTare.Text = "TX-4411"
                                  ' Add starts a new truck from the plate that was typed. Save
                                  ' then writes the truck and its tare, one row in each table.
                                  tares.cmdAdd.PerformClick()
                                  tares.txtTareDescription.Text = "Blue Kenworth"
                                  tares.txtTareValue.Text = "14250.5"
                                  tares.cmdSave.PerformClick()
                                  Assert.Equal({1L, 1L}, {Rows("Trucks"), Rows("TruckTares")})

                                  ' Searching for only part of the plate still finds TX-4411, and
                                  ' it finds it as the single row.
                                  tares.txtTare.Text = "4411"
                                  tares.cmdSearchTares.PerformClick()
                                  Dim found = Assert.Single(tares.DataGridView1.Rows.Cast(Of DataGridViewRow))
                                  ' The grid's columns are read by name, and each cell is compared
                                  ' as a string.
                                  Assert.Equal({"TX-4411", "Blue Kenworth", "14250.5"}, {"LicensePlate", "TheTareName", "TareValue"}.Select(Function(c) found.Cells(c).Value.ToString()))
                                  found.Selected = True
                                  ' Edit loads the selected row's tare back into the entry fields.
                                  tares.cmdEditSelectedTare.PerformClick()
                                  Assert.Equal("14250.5", tares.txtTareValue.Text)
                                  ' The page stays in its Edit mode: a row clicked now is edited, not handed off.
                                  GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tares.DataGridView1, {New DataGridViewCellEventArgs(0, 0)})
                                  ' The page is still shown after the click, which is how the test
                                  ' sees that the row was not handed off.
                                  Assert.True(tares.Visible)

                                  ' The deletion is confirmed in a message box (a form of this process under Mono).
                                  WhileEachShown(Of Form)(Sub(f)
                                                              ' Only the confirmation titled "Delete Tare?" is
                                                              ' answered, and OK lets the deletion go ahead.
                                                              If f.Text = "Delete Tare?" Then f.DialogResult = DialogResult.OK
                                                          End Sub, Sub() tares.cmdDeleteTare.PerformClick())
                                  Assert.Empty(tares.DataGridView1.Rows)
                                  ' The deletion removes both the truck and its tare from the
                                  ' database, not just the row from the grid.
                                  Assert.Equal({0L, 0L}, {Rows("Trucks"), Rows("TruckTares")})
                              End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Each count opens its own connection to the settings database. SQLite returns COUNT(*) as a
    ''' 64-bit integer, so it is returned as a Long.
    ''' </summary>
    Private Shared Function Rows(table As String) As Long
        Using db As New SQLiteConnection("Data Source=" & Path.Combine(Folder, "IntegratedScale.db"))
            db.Open()
            Return CLng(New SQLiteCommand("SELECT COUNT(*) FROM " & table, db).ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Presses the settings button and runs steps on the interview it opens; the interview is
    ''' closed if the steps leave it open, and what they threw is thrown here.
    ''' </summary>
    Private Shared Sub InInterview(host As PosHost.PosHostForm, steps As Action(Of frmSetupInterview))
        ' A failure inside the steps is caught rather than let through, so the interview is still
        ' closed below. It is thrown again once the form is gone.
        Dim thrown As Exception = Nothing
        WhileShown(Of frmSetupInterview)(Sub(i)
                                              Try
                                                  steps(i)
                                              Catch ex As Exception
                                                  thrown = ex
                                              End Try
                                              ' Steps that closed the interview themselves, for
                                              ' example through Save and Exit, leave it hidden,
                                              ' and then nothing more is done.
                                              If i.Visible Then i.Close()
                                          End Sub, Sub() Assert.True(host.PressButton("Ability Scale Settings")))
        ' ExceptionDispatchInfo throws the captured exception again with its original stack trace,
        ' so the report points at the failing assertion inside the steps.
        If thrown IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(thrown).Throw()
    End Sub

End Class
