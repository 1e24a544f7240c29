' Shows license details on a form and lets the user register or remove the license. Both buttons
' call into the nested SharedLicense class, which replaces, validates or deactivates the shared
' _license object. SetLabels then rebuilds the labels from that same object, and SetLicenseButtons
' toggles the buttons from it. Load also calls SetLabels, so the form opens in the current state.
' Errors are written through WriteLog; Deactivate also tells the user by message box.
Imports System.ComponentModel
Imports DeployLX.Licensing.v5

Public Class frmLicense


    ''' <summary>
    ''' Load builds the labels once; the button handlers refresh them after each license change.
    ''' </summary>
    Private Sub frmLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetLabels()
    End Sub

    ''' <summary>
    ''' The LicenseProvider attribute ties this type to the licensing manager, and this type is
    ''' passed to ShowRegistrationForm, Validate and Deactivate so they all resolve the same
    ''' license.
    ''' </summary>
    <LicenseProvider(GetType(SecureLicenseManager))> _
    Public Class SharedLicense

        ''' <summary>
        ''' Returns True only when the registration form produced a different license object, which
        ''' then replaces _license. Returns False when no license is loaded, when the form returned
        ''' nothing or the same object, or on any exception.
        ''' </summary>
        Public Shared Function ShowRegistration() As Boolean

            Try

                If _license Is Nothing Then Return False

                ' Show the registration form (built into the license component)
                ' Lots of parameters to the form can be passed via LicenseValidationRequestInfo class
                Dim rqinfo As New LicenseValidationRequestInfo

                ' Don't show the final message
                rqinfo.ShowFinalErrorReport = False


                ' Show the registration form (built into the license component)
                Dim lic As SecureLicense = _license.ShowRegistrationForm(Nothing, GetType(SharedLicense), rqinfo)
                ' Comparing references separates a newly issued license from the old one handed
                ' back unchanged; only a new one causes the old one to be disposed.
                If lic IsNot Nothing AndAlso lic IsNot _license Then
                    ' new license was made
                    _license.Dispose()
                    _license = lic

                    ShowRegistration = True
                Else
                    ShowRegistration = False
                End If

                ' Runs whether or not the license was replaced, so unlocking done in place on the
                ' existing object also marks the integrated scale license valid; this line never
                ' sets it back to False.
                If _license.WasUnlockedThisTime = True Then IntegratedScaleLicenseIsValid = True
            Catch ex As Exception
                WriteLog("QBPOSAddon.SharedLicense.ShowRegistration() --- " & ex.Message, POSLoggerSeverity.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' When no license is loaded yet, one is validated first, so the flag and setting side
        ''' effects happen before any prompt; the user must confirm before the server call.
        ''' </summary>
        Public Shared Sub Deactivate(ByRef frm As Object)
            If _license Is Nothing Then
                WriteLog("AbilityScale.frmLicensing.SharedLicense.Deactivate() --- SecureLicenseManager.Validate", POSLoggerSeverity.Debug)
                _license = SecureLicenseManager.Validate(Nothing, GetType(SharedLicense), Nothing)
                ' The truck-scale permission comes from a serial-number flag; when it is off, the
                ' AllowScrapFunctions setting is forced to "False" as well.
                LicAllowsTruckScaleFeatures = _license.GetFlag(CType(1, SerialNumberFlags))
                If LicAllowsTruckScaleFeatures = False Then setAppSetting("AllowScrapFunctions", "False")
            End If

            ' An unactivated license has nothing to release, so the method stops before asking the
            ' user.
            If _license.IsActivated = False Then
                MsgBox("No License Found, cant deactivate.", , "Remove License")
                Exit Sub
            End If
            If MsgBox("This will remove the License from this machine and allow you to register it at another location, This requires an internet connection. Are you sure you want to do this?", MsgBoxStyle.YesNo, "Remove License") = MsgBoxResult.Yes Then
                Try
                    If _license Is Nothing Then
                        MsgBox("Cant Create License Object, can't deactivate.", , "Remove License")
                        Exit Sub
                    End If

                    ' Deactive the license (this writes out the current system to the license server)
                    Dim reqirequestinfo_def As New LicenseValidationRequestInfo
                    ' On success the scale license flag is cleared and the method returns; a False
                    ' result falls through to the failure message.
                    If SecureLicenseManager.Deactivate(_license, Nothing, GetType(SharedLicense), reqirequestinfo_def) Then

                        '  Tell the user and get out...
                        MsgBox("License Deactivated.", , "Remove License")
                        IntegratedScaleLicenseIsValid = False
                        Exit Sub
                    End If

                    ' Possibly was an error registering?
                    MsgBox("Unable to Deactivate License.", , "Remove License")
                Catch ex As Exception
                    ' This handler prefixes the log text with the current time, unlike the other
                    ' handlers.
                    WriteLog(Now.ToString & " --- QBPOSAddon.SharedLicense.Deactivate() --- " & ex.Message, POSLoggerSeverity.Error)
                    MsgBox("Unable to Deactivate License.", , "Remove License")
                End Try
            End If
        End Sub
    End Class

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        Try
            ' The Boolean result is ignored; the labels are refreshed either way, so the form
            ' reflects whatever _license now holds.
            SharedLicense.ShowRegistration()
            SetLabels()
        Catch ex As Exception
            WriteLog("TotalCustomer.frmLicensing.btnRegister_Click() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub

    Private Sub btnDeactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeactivate.Click
        Try
            SharedLicense.Deactivate(Me)
            SetLabels()
        Catch ex As Exception
            WriteLog("TotalCustomer.frmLicensing.btnDeactivate_Click() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses between two layouts. With licensing on, the text comes from _license: edition,
    ''' expiry, registrant and serial. With it off, the fixed application name and version are shown
    ''' and both buttons are disabled.
    ''' </summary>
    Private Sub SetLabels()
        Try
            If UseLicensing = True Then
                lblHeaderLic.Text = GetAssemblyName() & vbNewLine

                lblHeaderLic.Text &= GetAssemblyVersion() & vbNewLine
                If Not _license Is Nothing Then

                    lblHeaderLic.Text &= _license.Edition & vbNewLine

                    ' CBool throws if the setting is missing or not a Boolean string; the outer
                    ' Catch then logs the error and leaves the labels partly filled.
                    Dim debugMode As Boolean = CBool(getAppSetting("DebugMode"))
                    If debugMode = False Then
                        Try
                            Dim remaining As New TimeSpan
                            remaining = _license.GetTimeMonitor().TimeRemaining
                            ' A zero remaining time is shown as a registered license. Otherwise
                            ' the expiry date is now plus the remaining span; for example, 10 days
                            ' remaining shows that date followed by "10.00:00:00".
                            If remaining = TimeSpan.Zero Then
                                If debugMode = True Then WriteLog("frmLicense.SetLabels() ---TimeRemaining = TimeSpan.Zero", POSLoggerSeverity.Debug)
                                lblHeaderLic.Text &= "Registered Version"
                            Else
                                If debugMode = True Then WriteLog("frmLicense.SetLabels() --- Not zero time remaning", POSLoggerSeverity.Debug)
                                Dim dt As Date = Now.Add(remaining)
                                If Not remaining.ToString = "0" Then
                                    lblHeaderLic.Text &= String.Format("Expires on {0} ({1})", dt.ToShortDateString, remaining.ToString)
                                End If
                            End If
                        Catch
                        End Try
                    End If
                Else
                    lblHeaderLic.Text &= "Un-Registered Version" & vbNewLine
                End If


                If Not _license Is Nothing Then
                    ' "Licensed To:" appears only for an unlocked license, while name,
                    ' organization and serial are filled from any loaded license. With licensing
                    ' on but no license, those three labels keep their previous text.
                    If _license.IsUnlocked = True Then
                        lblInfoHeader.Text = "Licensed To:" & vbNewLine
                    Else
                        lblInfoHeader.Text = String.Empty
                    End If
                Else
                    lblInfoHeader.Text = String.Empty
                End If
                If Not _license Is Nothing Then
                    lblName.Text = _license.RegistrationInfo("Name")
                    lblOrganization.Text = _license.RegistrationInfo("Organization")
                    lblSerialNumber.Text = _license.SerialNumber
                End If

                SetLicenseButtons()
            Else
                lblHeaderLic.Text = App_Name & "©" & vbNewLine
                lblHeaderLic.Text &= "version " & GetAssemblyVersion() & vbNewLine
                lblInfoHeader.Text = String.Empty
                lblName.Text = String.Empty
                lblOrganization.Text = String.Empty
                lblSerialNumber.Text = String.Empty
                btnRegister.Enabled = False
                btnDeactivate.Enabled = False
            End If

        Catch ex As Exception
            WriteLog("TotalCustomer.frmLicensing.SetLabels() " & ex.Message, POSLoggerSeverity.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Register is enabled only while the license is not unlocked, and Deactivate only while it is,
    ''' so exactly one is enabled when a license exists; with none, only Register is enabled.
    ''' </summary>
    Private Sub SetLicenseButtons()
        Try
            If Not _license Is Nothing Then
                btnRegister.Enabled = Not _license.IsUnlocked
                btnDeactivate.Enabled = _license.IsUnlocked
            Else
                btnRegister.Enabled = True
                btnDeactivate.Enabled = False
            End If
        Catch ex As Exception
            WriteLog("AbilityScale.frmLicensing.SetLicenseButtons() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub
End Class
