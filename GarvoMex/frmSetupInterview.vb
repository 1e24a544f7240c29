Public Class frmSetupInterview

    Private subFocus As Form 'The most recently selected InteriorForm(s)
    Private subIndex As Integer
    Private UnsavedChanges As Boolean

#Region "Pages"

    Friend Welcome As frmWelcome
    Friend RandomWeight As frmRandomWeight
    Friend WeighedItemOptions As frmWeighedItemOptions
    Friend HardwareOptions As frmHardwareOptions
    Friend StoredTares As frmStoredTares
    Friend License As frmLicense
    Friend Complete As frmComplete
    Friend TruckScaleOptions As frmTruckScaleOptions

#End Region


#Region "Subroutines"

    'User clicks form heading (header graphic)
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.scalevendor.example")
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmSetupInterview.LinkLabel1.LinkClicked() --- " & ex.Message)
        End Try
    End Sub

    Private Sub frmSetupInterview_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        WriteLog("Leaving frmSetupInterview", POSLoggerSeverity.Debug)
    End Sub

    Private Sub frmSetupInterview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WriteLog("Entering frmSetupInterview", POSLoggerSeverity.Debug)
        'currently processing frmSetupInterview.Load()
        Try

            'frmSetupInterview Load
            Dim isDebugModeEnabled As Boolean = CBool(getAppSetting("DebugMode"))
            Dim isFirstRun As Boolean = False
            ' FirstRun is cleared as soon as it is read, so only the very first launch stays on
            ' Welcome. Every later launch moves on to Weighed Item Options once setup is done.
            If CBool(getAppSetting("FirstRun")) Then
                isFirstRun = True
                setAppSetting("FirstRun", False)
            End If


            'Initialize the image asciated with the buttons on the left-nav
            PreInitButtons()
            If isDebugModeEnabled Then WriteLog("frmSetupInterview.Load() --- PreInitButtons Called", POSLoggerSeverity.Debug)

            'Intialize each user control and prepare them to be activated
            InitSubForms(isDebugModeEnabled)
            If isDebugModeEnabled Then WriteLog("frmSetupInterview.Load() --- InitSubForms Called", POSLoggerSeverity.Debug)

            'Initialize the images on the left-nav to indicate the progress or value set in the app settings
            InitButtons()
            If isDebugModeEnabled Then WriteLog("frmSetupInterview.Load() --- InitButtons Called", POSLoggerSeverity.Debug)

            'Load the welcome window
            navWelcome_Click(sender, e)
            If isDebugModeEnabled Then WriteLog("frmSetupInterview.Load() --- navWelcome_Click Called", POSLoggerSeverity.Debug)

            'when the form loads, initialize things the the condidtion that there are no unsaved changes
            UnsavedChanges = False

            'Is Truck Scale supported by the license?
            If Not LicAllowsTruckScaleFeatures Then
                navTruckScale.Visible = False
                pbTruckScale.Visible = False
            End If
            If isDebugModeEnabled Then WriteLog("frmSetupInterview.Load() --- LicAllowsTruckScaleFeatures Called", POSLoggerSeverity.Debug)

            'Set the version in the lower left hand corner of the user control
            lblVersion.Text = "GarvoMex" & vbCrLf & _
                              "     Version " & GetAssemblyVersion()

            ' This runs last, after every page exists and the nav images are set, so Welcome is
            ' only a stepping stone on runs after the first.
            If Not isFirstRun Then navWeighedItemOptions_Click(sender, e)

            If isDebugModeEnabled Then WriteLog("frmSetupInterview.Load() --- frmSetupInterview Complete", POSLoggerSeverity.Debug)

        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.Load() --- " & ex.Message)
        End Try
    End Sub

    Private Sub btnSaveExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveExit.Click
        Try

            ' Only these pages have their settings saved here. If any SaveSettings call throws,
            ' the handler logs the error and the wizard stays open, because none of the Close
            ' calls below are reached.
            RandomWeight.SaveSettings()

            WeighedItemOptions.SaveSettings()
            HardwareOptions.SaveSettings()
            ' TruckScaleOptions stays Nothing if InitSubForms failed before creating it, so it is
            ' guarded at every step.
            If TruckScaleOptions IsNot Nothing Then
                TruckScaleOptions.SaveSettings()
            End If

            ' Every page is closed and disposed before the host form, because each one sits in
            ' pMain.Controls.
            Welcome.Close()
            RandomWeight.Close()
            WeighedItemOptions.Close()
            HardwareOptions.Close()
            StoredTares.Close()
            License.Close()
            Complete.Close()
            If TruckScaleOptions IsNot Nothing Then
                TruckScaleOptions.Close()
            End If

            Welcome.Dispose()
            RandomWeight.Dispose()
            WeighedItemOptions.Dispose()
            HardwareOptions.Dispose()
            StoredTares.Dispose()
            License.Dispose()
            Complete.Dispose()
            If TruckScaleOptions IsNot Nothing Then
                TruckScaleOptions.Dispose()
            End If

            ' The host is closed first and then disposed explicitly, which raises Disposed and
            ' writes the "Leaving" log entry.
            Me.Close()
            MyBase.Dispose()
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.btnSaveExit.Click() --- " & ex.Message)
        End Try
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        'If Next is pressed, the subIndex will be used to fire the click event of the following page

        Try
            ' Each case opens the page whose index is one higher than subIndex (0 Welcome, 1
            ' Weighed Item, 2 Hardware, 3 Random Weight, 4 Truck Scale, 5 Stored Tares, 6 License,
            ' 7 Complete). There is no case 7 because Next is disabled on Complete.
            Select Case subIndex
                Case 0 'Weighed Item Options
                    navWeighedItemOptions_Click(sender, e)
                Case 1 'Hardware Options
                    navHardwareOptions_Click(sender, e)
                Case 2 'Random Weight
                    navRandomWeight_Click(sender, e)
                Case 3 'Truck Scale Options
                    navTruckScale_Click(sender, e)
                Case 4 'Stored Tares
                    navStoredTares_Click(sender, e)
                Case 5  'License
                    navLicense_Click(sender, e)
                Case 6  'Complete
                    navComplete_Click(sender, e)

            End Select

        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.btnNext.Click() --- " & ex.Message)
        End Try

    End Sub
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        'when the back button is clicked, subIndex will be used to determined where is should 'Go Back' to

        Try
            ' Each case opens the page whose index is one lower than subIndex. There is no case 0
            ' because Back is disabled on Welcome. Case 4 goes through navRandomWeight_Click, and
            ' case 5 goes through navTruckScale_Click, which may skip to Random Weight.
            Select Case subIndex
                Case 1 'Welcome, Next is Weighed Item Options
                    navWelcome_Click(sender, e)
                Case 2 'Weighed Item Options, Next is Hardware Options
                    navWeighedItemOptions_Click(sender, e)
                Case 3 'Hardware Options, Next is Random Weigt
                    navHardwareOptions_Click(sender, e)
                Case 4 'Random Weight, Next is Truck Scale
                    navRandomWeight_Click(sender, e)
                Case 5 'Truck Scale, Next is Stored Tares
                    navTruckScale_Click(sender, e)
                Case 6 'Stored Tares, Next is License
                    navStoredTares_Click(sender, e)
                Case 7 'License, Next is Complete
                    navLicense_Click(sender, e)

            End Select

        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.btnBack.Click() --- " & ex.Message)
        End Try


    End Sub
    Private Sub txtTare_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'Only digits, control keys and the decimal point are accepted; Enter moves to the next field
        Try
            If Not Char.IsNumber(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> "." Then
                e.Handled = True
            End If

            ' Return is a control character, so the filter above lets it through. It is then
            ' turned into a Tab to move focus to the next field.
            If e.KeyChar = ChrW(Keys.Return) Then
                SendKeys.Send("{TAB}")
            End If
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.txtTare.KeyPress() --- " & ex.Message)
        End Try
    End Sub

    Private Sub navWelcome_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navWelcome.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        Try
            ' The hand cursor is shown only for pages other than the current one. The number
            ' compared here must equal the subIndex set by this entry's Click handler.
            If subIndex <> 0 Then Me.Cursor = Cursors.Hand
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navWelcome.MouseHover() --- " & ex.Message)
        End Try

    End Sub
    Private Sub navWelcome_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navWelcome.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' The Welcome visit is recorded in dispWelcome, but InitButtons marks Welcome regardless of
    ''' that flag.
    ''' </summary>
    Private Sub navWelcome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navWelcome.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        Try
            Me.Text = "GarvoMex©::  Welcome to GarvoMex©"
            subFocus = Welcome
            ' subIndex is the single source for Next, Back and the hover cursor, so its value must
            ' match this page's position in the Next and Back tables.
            subIndex = 0
            Welcome.BringToFront()
            pbWelcome.Image = My.Resources.QB_Check_X
            ' Back is disabled because btnBack_Click has no case for index 0.
            btnBack.Enabled = False
            btnNext.Enabled = True
            ' The flag is written only the first time the page is visited. InitButtons reads it on
            ' the next launch to restore the checkmark.
            If Not CBool(getAppSetting("dispWelcome")) Then setAppSetting("dispWelcome", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navWelcome.Click() --- " & ex.Message)
        End Try

    End Sub

    Private Sub navWeighedItemOptions_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navWeighedItemOptions.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        If subIndex <> 1 Then Me.Cursor = Cursors.Hand
    End Sub
    Private Sub navWeighedItemOptions_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navWeighedItemOptions.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub navWeighedItemOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navWeighedItemOptions.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        Try
            Me.Text = "GarvoMex©::  Weighed Item Options"
            subFocus = WeighedItemOptions
            ' Index 1 is Weighed Item Options. Next goes to Hardware Options and Back goes to
            ' Welcome.
            subIndex = 1
            WeighedItemOptions.BringToFront()
            pbWeighedItemOptions.Image = My.Resources.QB_Check_X
            btnBack.Enabled = True
            btnNext.Enabled = True
            ' This flag persists the visited mark, which InitButtons restores on the next launch.
            If Not CBool(getAppSetting("dispWeighedItemOptions")) Then setAppSetting("dispWeighedItemOptions", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navWeighedItemOptions.Click() --- " & ex.Message)
        End Try

    End Sub
    Private Sub navHardwareOptions_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navHardwareOptions.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        If subIndex <> 2 Then Me.Cursor = Cursors.Hand
    End Sub
    Private Sub navHardwareOptions_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navHardwareOptions.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub navHardwareOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navHardwareOptions.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        Try
            Me.Text = "GarvoMex©::  Hardware Options"
            subFocus = HardwareOptions
            ' Index 2 is Hardware Options. Next from here opens Random Weight.
            subIndex = 2
            HardwareOptions.BringToFront()
            pbHardwareOptions.Image = My.Resources.QB_Check_X
            btnBack.Enabled = True
            btnNext.Enabled = True
            If Not CBool(getAppSetting("dispHardwareOptions")) Then setAppSetting("dispHardwareOptions", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navHardwareOptions.Click() --- " & ex.Message)
        End Try

    End Sub

    Private Sub navRandomWeight_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navRandomWeight.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        If subIndex <> 3 Then Me.Cursor = Cursors.Hand
    End Sub
    Private Sub navRandomWeight_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navRandomWeight.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub navRandomWeight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navRandomWeight.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        Try
            Me.Text = "GarvoMex©:: Random Weight Options"
            subFocus = RandomWeight
            ' Index 3 is Random Weight. Next goes through navTruckScale_Click, which may skip to
            ' Stored Tares.
            subIndex = 3
            RandomWeight.BringToFront()
            pbRandomWeight.Image = My.Resources.QB_Check_X
            btnBack.Enabled = True
            btnNext.Enabled = True
            If Not CBool(getAppSetting("dispRandomWeight")) Then setAppSetting("dispRandomWeight", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navRandomWeight.Click() --- " & ex.Message)
        End Try

    End Sub

    Private Sub navTruckScale_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navTruckScale.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        If subIndex <> 4 Then Me.Cursor = Cursors.Hand
    End Sub
    Private Sub navTruckScale_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navTruckScale.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub navTruckScale_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navTruckScale.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        Try
            ' Without a truck scale license this page is skipped in whichever direction the user
            ' is moving. subIndex 5 means Back was pressed on Stored Tares, so the wizard lands on
            ' Random Weight. Any other index means Next was pressed from Random Weight, so it
            ' lands on Stored Tares. This works only because subIndex still holds the page being
            ' left.
            If Not LicAllowsTruckScaleFeatures Then
                If subIndex = 5 Then
                    'going back from Stored Tares, skip back to Random Weight
                    navRandomWeight_Click(sender, e)
                Else
                    'going on from Random Weight, skip ahead to Stored Tares
                    navStoredTares_Click(sender, e)
                End If
                Exit Sub
            End If
            Me.Text = "GarvoMex©:: Truck Scale Options"
            subFocus = TruckScaleOptions
            ' Index 4 is reached only when the license allows truck scale features.
            subIndex = 4
            TruckScaleOptions.BringToFront()
            pbTruckScale.Image = My.Resources.QB_Check_X
            btnBack.Enabled = True
            btnNext.Enabled = True
            If Not CBool(getAppSetting("dispTruckScale")) Then setAppSetting("dispTruckScale", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navTruckScale.Click() --- " & ex.Message)
        End Try

    End Sub
    Private Sub navStoredTares_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navStoredTares.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        If subIndex <> 5 Then Me.Cursor = Cursors.Hand
    End Sub
    Private Sub navStoredTares_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navStoredTares.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub navStoredTares_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navStoredTares.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        Try
            Me.Text = "GarvoMex©:: Stored Tares"
            subFocus = StoredTares
            ' Index 5 is Stored Tares. navTruckScale_Click checks for this value to tell Back
            ' apart from Next.
            subIndex = 5
            subFocus.BringToFront()
            pbStoredTares.Image = My.Resources.QB_Check_X
            btnBack.Enabled = True
            btnNext.Enabled = True
            If Not CBool(getAppSetting("dispStoredTares")) Then setAppSetting("dispStoredTares", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navStoredTares.Click() --- " & ex.Message)
        End Try

    End Sub
    Private Sub navLicense_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navLicense.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        If subIndex <> 6 Then Me.Cursor = Cursors.Hand
    End Sub
    Private Sub navLicense_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navLicense.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub navLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navLicense.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        Try
            Me.Text = "GarvoMex©:: License"
            subFocus = License
            ' Index 6 is License. Next from here opens Complete.
            subIndex = 6
            License.BringToFront()
            pbLicense.Image = My.Resources.QB_Check_X
            btnBack.Enabled = True
            btnNext.Enabled = True
            If Not CBool(getAppSetting("dispLicense")) Then setAppSetting("dispLicense", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navLicense.Click() --- " & ex.Message)
        End Try

    End Sub

    Private Sub navComplete_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles navComplete.MouseHover
        'Display the DragHand() cursor on if the InteriorForm (dialog) is not already active
        If subIndex <> 7 Then Me.Cursor = Cursors.Hand
    End Sub
    Private Sub navComplete_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles navComplete.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub navComplete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles navComplete.Click
        'Activate the IntiriorForm dialog and set everything in frmSetupIntreview that changed with it.
        'This is the final form of the Interview

        Try
            Me.Text = "GarvoMex©:: Complete"
            subFocus = Complete
            ' Index 7 is the last page. Next is disabled here, and Back returns to License.
            subIndex = 7
            Complete.BringToFront()
            pbComplete.Image = My.Resources.QB_Check_X
            btnBack.Enabled = True
            ' Next is disabled because btnNext_Click has no page after index 7.
            btnNext.Enabled = False
            If Not CBool(getAppSetting("dispComplete")) Then setAppSetting("dispComplete", True)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.navComplete.Click() --- " & ex.Message)
        End Try

    End Sub

#Region "Helper Procedures"

    'Intialize each user control and prepare them to be activated
    '- instantiate all interior form
    '- configure owner-client relationships
    '- show all interior forms
    '- brings frmWelcome to the foreground in z-order
    Private Sub InitSubForms(Optional ByVal IsDebugModeEnabled As Boolean = False)
        ' Every page is created and shown up front, stacked in pMain. Switching pages only changes
        ' z-order through BringToFront, so each page keeps its entered values while the user moves
        ' around. If one constructor throws, the catch logs it and the fields for the pages after
        ' it stay Nothing.
        Try
            'the idea here is to instantiate all of the InteriorForms and create the
            'assign the client-owner relationship and set client display paramaters

            Complete = New frmComplete
            PrepareInteriorForm(Complete)
            Complete.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- Complete Called Sucessfully", POSLoggerSeverity.Debug)

            RandomWeight = New frmRandomWeight
            PrepareInteriorForm(RandomWeight)
            RandomWeight.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- RandomWeight Called Sucessfully", POSLoggerSeverity.Debug)


            WeighedItemOptions = New frmWeighedItemOptions
            PrepareInteriorForm(WeighedItemOptions)
            WeighedItemOptions.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- WeighedItemOptions Called Sucessfully", POSLoggerSeverity.Debug)


            HardwareOptions = New frmHardwareOptions
            PrepareInteriorForm(HardwareOptions)
            HardwareOptions.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- HardwareOptions Called Sucessfully", POSLoggerSeverity.Debug)


            TruckScaleOptions = New frmTruckScaleOptions
            PrepareInteriorForm(TruckScaleOptions)
            TruckScaleOptions.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- TruckScaleOptions Called Sucessfully", POSLoggerSeverity.Debug)

            ' Stored Tares is opened in edit mode so that tares can be maintained inside the
            ' wizard.
            StoredTares = New frmStoredTares("Edit", 0L, "") '- we want to edit tares in the interview
            PrepareInteriorForm(StoredTares)
            StoredTares.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- StoredTares Called Sucessfully", POSLoggerSeverity.Debug)


            License = New frmLicense
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- New frmLicense Called Sucessfully", POSLoggerSeverity.Debug)
            PrepareInteriorForm(License)
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() ---  PrepareInteriorForm(License) Called Sucessfully", POSLoggerSeverity.Debug)
            License.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- License.Show Called Sucessfully", POSLoggerSeverity.Debug)

            Welcome = New frmWelcome
            PrepareInteriorForm(Welcome)
            Welcome.Show()
            If IsDebugModeEnabled Then WriteLog("frmSetupInterview.InitSubForms() --- Welcome Called Sucessfully", POSLoggerSeverity.Debug)


            'all objects have been created and bound to the parent
            'the welcome form is the first to be brought forward and displayed immidiately
            Welcome.BringToFront()


        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.InitSubForms() --- " & ex.Message)
        End Try
    End Sub

    'Designates the target form (dialog) as an interior form (dialog)
    '1) By reference 
    '2) Location
    '3) height
    '4) width values are set
    '5) the interior form (dialog) is added to the sollection of controls for the parent
    Private Sub PrepareInteriorForm(ByRef frm As Form)
        Try
            'It's important to set the TopLevel = False to allow use of form within a form
            frm.TopLevel = False
            frm.Location = New Point(0, 0)
            ' The page is sized to pMain once, at creation. pMain is not resized afterward because
            ' the host border is FixedSingle.
            frm.Height = pMain.Height
            frm.Width = pMain.Width
            pMain.Controls.Add(frm)
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.PrepareInteriorForm() --- " & ex.Message)
        End Try

    End Sub

    'Assign the default empty filler image to the left-nave buttons
    Private Sub PreInitButtons()
        Try


            pbComplete.Image = My.Resources.QB_Check_O
            pbRandomWeight.Image = My.Resources.QB_Check_O
            pbHardwareOptions.Image = My.Resources.QB_Check_O
            pbTruckScale.Image = My.Resources.QB_Check_O
            pbStoredTares.Image = My.Resources.QB_Check_O
            pbLicense.Image = My.Resources.QB_Check_O
            pbWeighedItemOptions.Image = My.Resources.QB_Check_O
            pbWelcome.Image = My.Resources.QB_Check_X
        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.PreInitButtons() --- " & ex.Message)
        End Try
    End Sub

    'Initialize the images that display the values of the AppSettings(AppDataFolder + "AppSettings.xml" object

    Private Sub InitButtons()
        ' pbWelcome is always marked. Every other page is marked only if its disp* flag was saved
        ' on an earlier visit.
        Try

            pbWelcome.Image = My.Resources.QB_Check_X

            If CBool(getAppSetting("dispWeighedItemOptions")) Then
                pbWeighedItemOptions.Image = My.Resources.QB_Check_X
            End If
            If CBool(getAppSetting("dispHardwareOptions")) Then
                pbHardwareOptions.Image = My.Resources.QB_Check_X
            End If

            If CBool(getAppSetting("dispRandomWeight")) Then
                pbRandomWeight.Image = My.Resources.QB_Check_X
            End If
            If CBool(getAppSetting("dispTruckScale")) Then
                pbTruckScale.Image = My.Resources.QB_Check_X
            End If
            If CBool(getAppSetting("dispStoredTares")) Then
                pbStoredTares.Image = My.Resources.QB_Check_X
            End If
            If CBool(getAppSetting("dispLicense")) Then
                pbLicense.Image = My.Resources.QB_Check_X
            End If
            If CBool(getAppSetting("dispComplete")) Then
                pbComplete.Image = My.Resources.QB_Check_X
            End If

        Catch ex As Exception
            WriteErrorLog("frmSetupInterview.InitButtons() --- " & ex.Message)
        End Try
    End Sub

#End Region

#End Region
End Class
