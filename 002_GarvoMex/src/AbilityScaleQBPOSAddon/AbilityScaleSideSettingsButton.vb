' A home-screen side button that starts up the add-on and opens its setup screen. Construction
' shows a splash form and fixes the config paths. It then validates the config and database and
' runs license checks that set the shared IntegratedScaleLicenseIsValid and
' LicAllowsTruckScaleFeatures flags. Last, it records the POS window handle that other forms
' center on. On a first run a timer opens the setup interview soon after startup; a click does the
' same under a blackout overlay. Both routes start a progress form on its own thread and fill the
' UoM list before the setup form appears.
Imports Intuit.RSG.AddonContracts
Imports System.ComponentModel.Composition
Imports DeployLX.Licensing.v5

Namespace AbilityScaleQBPOSAddon
    <Export(GetType(IAccessPoint))>
    <AccessPointMetadata(AccessPoint:=POSAccessPoint.SideButton, Area:=POSArea.Home)>
    Public Class AbilityScaleSideSettingsButton
        Implements Intuit.RSG.AddonContracts.IAccessPoint

        <Import>
        Private _service As Intuit.RSG.AddonContracts.Host.IPOSService

        ''' <summary>
        ''' WithEvents connects this field to initTIMER_Tick. The timer exists only when FirstRun is
        ''' set, and the tick handler sets the field back to Nothing.
        ''' </summary>
        Private WithEvents initTIMER As Timer

        ''' <summary>
        ''' The importing constructor runs during composition, before the imported _service field is
        ''' filled, so nothing here relies on _service.
        ''' </summary>
        <ImportingConstructor>
        Protected Sub New(service As Intuit.RSG.AddonContracts.Host.IPOSService)
            Dim SplashForm As frmSplashScreen
            Try
                SplashForm = New frmSplashScreen
                SplashForm.Show()
                ' DoEvents lets the splash form paint before the slow validation below blocks the
                ' thread.
                Application.DoEvents()
                'nessary for me only
                configDirPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Fabrikam Systems\GarvoMex\"
                configFilepath = configDirPath & "IntegratedScale.config"
                WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() --- This is haunted debug version", POSLoggerSeverity.Info)
                WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() ---", POSLoggerSeverity.Info)


                Try
                    'Check the integrity of the file system, Return True if the configs can be built/rebuilt, and db is valid
                    If ValidateAppConfig(configDirPath, "IntegratedScale.config") Then
                        ' A valid config sets the license flag to True first; the licensing block
                        ' below may then turn it back to False.
                        IntegratedScaleLicenseIsValid = True
                        'if this is the first run, load the settings window
                        If getAppSetting("FirstRun") Then
                            initTIMER = New Timer
                            ' Interval is in milliseconds, so the first-run setup opens about 2.5
                            ' seconds after construction, once the POS window is up.
                            initTIMER.Interval = 2500
                            initTIMER.Enabled = True
                            initTIMER.Start()
                        End If

                        ValidateDatabase(configDirPath)
                    End If
                Catch ex As Exception
                    WriteLog("QBPOSAddon.ScaleSettingsButton.New() 1 --- " & ex.Message, POSLoggerSeverity.Error)
                End Try


                Try
                    If UseLicensing Then
                        DelayedLimitEvents()
                        WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() --- SecureLicenseManager.Validate", POSLoggerSeverity.Debug)
                        Dim reqinfo As New LicenseValidationRequestInfo
                        ' Any license held from an earlier construction is disposed before
                        ' revalidating, and errors from that dispose are ignored.
                        Try : _license?.Dispose() : Catch : End Try
                        _license = SecureLicenseManager.Validate(Me, GetType(AbilityScaleSideSettingsButton), reqinfo)
                        ' Truck features come from Flag1 of the serial number, or from a trial
                        ' license. Without them, AllowScrapFunctions is saved as False, which is
                        ' the setting the receipt scrap buttons check.
                        LicAllowsTruckScaleFeatures = _license.GetFlag(SerialNumberFlags.Flag1)
                        If LicAllowsTruckScaleFeatures = False Then
                            If _license.IsTrial Then
                                LicAllowsTruckScaleFeatures = True
                            End If
                        End If

                        If LicAllowsTruckScaleFeatures = False Then
                            setAppSetting("AllowScrapFunctions", "False")
                        End If
                    Else
                        'expire the software if given timer has expired
                        If Now > timedExpire Then
                            MsgBox(String.Format("Beta Copy, this software expired on {0}.", timedExpire.ToShortDateString))
                            IntegratedScaleLicenseIsValid = False
                        Else
                            IntegratedScaleLicenseIsValid = True
                        End If
                    End If
                Catch ex As DeployLX.Licensing.v5.NoLicenseException
                    ' When no license is found, validation runs again with forms suppressed. A
                    ' trial unlocks everything. Any other result marks the license invalid and
                    ' launches the install assistant.
                    Try
                        Dim reqinfo As New LicenseValidationRequestInfo
                        reqinfo.DontShowForms = True
                        _license = SecureLicenseManager.Validate(Me, GetType(AbilityScaleSideSettingsButton), reqinfo)
                        If _license.IsTrial Then
                            IntegratedScaleLicenseIsValid = True
                            LicAllowsTruckScaleFeatures = True
                        Else
                            IntegratedScaleLicenseIsValid = False
                            RunInstallAssist()
                        End If
                    Catch
                        IntegratedScaleLicenseIsValid = False
                    End Try
                Catch ex As Exception
                    WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() 2 --- " & ex.Message, POSLoggerSeverity.Error)
                    ' Any other failure also launches the install assistant and marks the license
                    ' invalid.
                    RunInstallAssist()
                    IntegratedScaleLicenseIsValid = False
                End Try


                SplashForm.Hide()
                SplashForm.Dispose()
                ' The handle is captured after the splash is gone, so it should be the POS window.
                ' The other buttons center their dialogs on it.
                POShandle = GetForegroundWindow()
            Catch ex As Exception
                ' The outer catch cleans up the splash only if it is still visible, because the
                ' normal path already hid and disposed it.
                If SplashForm IsNot Nothing Then
                    If SplashForm.Visible Then
                        SplashForm.Hide()
                        SplashForm.Dispose()
                    End If
                End If
                WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() 3 --- " & ex.Message, POSLoggerSeverity.Error)
            End Try

        End Sub

        ''' <summary>
        ''' The helper is started with shell execute from the 32-bit Program Files folder and not
        ''' awaited, so construction carries on while it runs.
        ''' </summary>
        Private Sub RunInstallAssist()
            Dim info As New ProcessStartInfo
            Dim process As Process

            info.UseShellExecute = True
            info.Arguments = String.Empty
            info.FileName = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Fabrikam Systems\InstallAssistant.exe"
            process = New Process
            process.StartInfo = info
            process.Start()
        End Sub

        ''' <summary>
        ''' Each call adds another pair of handlers to the license manager's static events; the
        ''' constructor calls it once for each instance.
        ''' </summary>
        Public Sub DelayedLimitEvents()

            AddHandler SecureLicenseManager.DelayedValidationComplete, AddressOf SecureLicenseManager_DelayedValidationComplete

            AddHandler SecureLicenseManager.DelayedValidationFailed, AddressOf SecureLicenseManager_DelayedValidationFailed

        End Sub

        ''' <summary>
        ''' A failed delayed validation clears the shared license flag after startup.
        ''' </summary>
        Public Sub SecureLicenseManager_DelayedValidationFailed(ByVal sender As Object, ByVal e As LicenseEventArgs)
            IntegratedScaleLicenseIsValid = False
        End Sub

        Public Sub SecureLicenseManager_DelayedValidationComplete(ByVal sender As Object, ByVal e As LicenseEventArgs)
            ' A completed delayed validation only pumps pending messages.
            Application.DoEvents()
        End Sub

        ''' <summary>
        ''' A click checks the config again, shows the progress form on its own thread, and fills
        ''' the UoM list. It then covers the POS with a blackout and shows the setup interview
        ''' modally, removing the blackout when the dialog closes.
        ''' </summary>
        Public Sub Execute(parameter As Object) Implements IAccessPoint.Execute
            Dim blackoutID As IntPtr

            Try
                POShandle = GetForegroundWindow() ' this has to be located before any forms are poped up on top of the duckhead
                'Check the integrity of the file system, Return True if the configs can be built/rebuilt, and db is valid
                If ValidateAppConfig(configDirPath, configFilepath) Then
                    If _service IsNot Nothing Then
                        Dim ProgressThread As New Threading.Thread(AddressOf showProgress)
                        ' stopThread is cleared before the progress thread starts.
                        stopThread = False ' Set the flag to false.

                        ' Start the thread.
                        ProgressThread.Start()
                        If _service IsNot Nothing Then BuildUoMList(_service) ' populate global var with UoM available in POS 

                        ' The returned ID is needed later to remove this overlay, both on the
                        ' normal path and in the catch.
                        blackoutID = Display.Blackout.POSShow(POShandle, 4, 0, "GarvoMex", "Set up Screen")
                        'last but not least, load the setup form. after it is fully loaded dispose of the background progress window
                        SetupInterview = New frmSetupInterview
                        Display.CenterByHWND(POShandle, SetupInterview, False, 0)
                        SetupInterview.ShowDialog()
                        'this is the proper place to put a blackout screen
                        Display.Blackout.Dispose(blackoutID, POShandle)
                    End If
                Else
                    ' This message is shown only when config validation fails, and it assumes
                    ' _service has been imported.
                    _service.ShowMessage("License could not be validated, Please contact Fabrikam Systems")
                End If

            Catch ex As Exception
                WriteErrorLog(Now.ToString & " --- QBPOSAddon.ScaleSettingsButton.Execute() --- " & ex.Message)
                ' If the exception came before POSShow, blackoutID is still its default zero value
                ' when it reaches Dispose.
                Display.Blackout.Dispose(blackoutID, POShandle)
            End Try

        End Sub

        ''' <summary>
        ''' Config validation runs again on every host query, so the button turns off whenever the
        ''' config becomes invalid.
        ''' </summary>
        Public Function CanExecute(parameter As Object) As Boolean Implements IAccessPoint.CanExecute
            ' no sense enabling this button without proper config
            Return ValidateAppConfig(configDirPath, configFilepath)
        End Function

        Public Event CanExecuteChanged As EventHandler Implements IAccessPoint.CanExecuteChanged

        Public ReadOnly Property Caption As String Implements IAccessPoint.Caption
            Get
                Return "Ability Scale Settings"
            End Get
        End Property

        Protected Overrides Sub Finalize()
            WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.Finalize() --- ", POSLoggerSeverity.Info)
            Console.WriteLine("Button Destroyed")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Console.WriteLine("Button Disposed")
        End Sub

        ''' <summary>
        ''' The tick does anything only once _service is imported, the license is valid and FirstRun
        ''' is still true. Until then the timer keeps ticking every 2.5 seconds and checks again.
        ''' </summary>
        Private Sub initTIMER_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles initTIMER.Tick
            Try
                If initTIMER.Enabled Then
                    If _service IsNot Nothing Then
                        If IntegratedScaleLicenseIsValid Then
                            If getAppSetting("FirstRun") Then
                                ' The timer is disabled before the modal dialog opens, so ticks
                                ' that come while the dialog is open do nothing and cannot open a
                                ' second setup form.
                                initTIMER.Enabled = False
                                Dim ProgressThread As New Threading.Thread(AddressOf showProgress)
                                stopThread = False ' Set the flag to false.

                                ' Start the thread.
                                ProgressThread.Start()

                                'load the setup form. after it is fully loaded dispose of the background progress window
                                BuildUoMList(_service) ' populate global var with UoM available in POS 
                                SetupInterview = New frmSetupInterview

                                SetupInterview.ShowDialog()
                                ' Once the setup form closes, the timer is disposed and the field
                                ' cleared, so the first-run path happens at most once for each
                                ' instance.
                                initTIMER.Dispose()
                                initTIMER = Nothing
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                WriteErrorLog(Now.ToString & " --- QBPOSAddon.ScaleSettingsButton.initTIMER_Tick() --- " & ex.Message)

            End Try
        End Sub

        ''' <summary>
        ''' This runs on the worker thread, so the progress form is created there and its ShowDialog
        ''' runs that thread's own message loop, separate from the UI thread that builds the setup
        ''' form. It is stored in Progress so other code can reach it.
        ''' </summary>
        Private Sub showProgress()
            Progress = New frmProgress
            Progress.ShowDialog()
        End Sub

    End Class


End Namespace
