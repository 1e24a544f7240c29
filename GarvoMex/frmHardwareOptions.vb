''' <summary>
''' Loads the scale settings from the application settings into the controls and writes them back
''' when the user applies them. LoadSettings fills the scale-standard list from the Scale.ScaleTypes
''' names, and picking one builds a temporary Scale only to show its serial parameters. When the
''' scale is enabled, a 750 ms timer keeps SetupInterview focused and hides the local ScaleDisplay
''' unless SetupInterview's caption is one of two titles; it stops itself once SetupInterview is
''' hidden. Closing the serial-settings dialog reloads everything, which also restarts that timer.
''' </summary>
Public Class frmHardwareOptions

    ''' <summary>
    ''' Passed to each temporary Scale built for the labels; never changed in this class.
    ''' </summary>
    Dim currentScaleNumber As Integer = 1
    ''' <summary>
    ''' Checked for Nothing before every use here.
    ''' </summary>
    Dim ScaleDisplay As frmScaleDisplay
    Private WithEvents tmrShowScaleWindow As Timer

    Private Sub tmrShowScaleWindow_Tick(sender As Object, e As EventArgs) Handles tmrShowScaleWindow.Tick
        Try
            If APP_Globals.SetupInterview.Text = "GarvoMex©::  Hardware Options" Or APP_Globals.SetupInterview.Text = "GarvoMex©:: Stored Tares" Then
                If Not (IsNothing(ScaleCommunication.ScaleDisplay)) Then
                    If GetForegroundWindow() <> IntPtr.Zero Then
                    End If
                End If
            Else
                ' Any caption other than the two titles hides the local display window.
                If Not (IsNothing(ScaleDisplay)) Then
                    If ScaleDisplay.Visible = True Then ScaleDisplay.Visible = False
                End If

            End If
            ' Pulls focus back to SetupInterview on every tick while it is visible; once it is
            ' hidden the timer disables itself until LoadSettings runs again.
            If APP_Globals.SetupInterview.Visible = True Then
                If APP_Globals.SetupInterview.ContainsFocus = False Then
                    APP_Globals.SetupInterview.Focus()
                End If
            Else
                tmrShowScaleWindow.Enabled = False
            End If
        Catch ex As Exception
            WriteLog("IntegratedScale.frmHardwareOptions.tmrShowScaleWindow.Tick() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub

    Private Sub frmHardwareOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadSettings()
    End Sub

    Private Sub frmHardwareOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub ScaleStoppedResponding()
        If Not ScaleDisplay Is Nothing Then ScaleDisplay.UpdateWeight(1, "No Scale", String.Empty)
    End Sub

    Private Sub LoadSettings()
        Try

            ' A setting that CBool cannot convert throws into the outer Catch, so none of the
            ' settings below are loaded.
            If CBool(getAppSetting("EnableScale")) = True Then
                ' One timer, made on the first load and started again on the next.
                If tmrShowScaleWindow Is Nothing Then tmrShowScaleWindow = New Timer
                tmrShowScaleWindow.Interval = 750
                tmrShowScaleWindow.Enabled = True
            Else
                If tmrShowScaleWindow IsNot Nothing Then tmrShowScaleWindow.Enabled = False
            End If
            cbScaleStandard.Items.Clear()
            ' The items are the enum names, so SelectedItem can be parsed back with Enum.Parse
            ' here and on selection, and is saved as that name.
            cbScaleStandard.Items.AddRange(System.Enum.GetNames(GetType(Scale.ScaleTypes)))
            Dim selectedScaleStandard As Scale.ScaleTypes
            Try
                ' A missing or unrecognised ScaleType makes Enum.Parse throw, and the selection
                ' falls back to Custom.
                selectedScaleStandard = System.Enum.Parse(GetType(Scale.ScaleTypes), (getAppSetting("ScaleType")))
            Catch ex As Exception
                selectedScaleStandard = Global.GarvoMex.Scale.ScaleTypes.Custom
            End Try
            ' Changing the selection raises SelectedIndexChanged, which fills the baud rate, data
            ' bits, parity and stop bits labels.
            cbScaleStandard.SelectedItem = System.Enum.GetName(GetType(Scale.ScaleTypes), selectedScaleStandard)


            'cbSerialPort
            cbSerialPort.Items.Clear()
            cbSerialPort.Items.AddRange(getAllPorts)
            ' The Length check keeps an empty stored port from counting as a match.
            If ((cbSerialPort.Items.Contains(getAppSetting("SerialPort"))) AndAlso (getAppSetting("SerialPort").Length > 0)) Then
                cbSerialPort.SelectedItem = getAppSetting("SerialPort")
            Else
                If cbSerialPort.Items.Count > 0 Then
                    ' Ports are sorted as strings, so from COM2, COM10 and COM1 the first item is
                    ' COM1, and COM10 comes before COM2.
                    cbSerialPort.SelectedIndex = 0
                    WriteLog("IntegratedScale.frmHardwareOptions.LoadSettings() Selected Port Doesnt Exist " & getAppSetting("SerialPort") & ", Setting new lowest port", POSLoggerSeverity.Warning)
                Else
                    ' With no ports the list stays empty, SelectedItem stays Nothing, and
                    ' SaveSettings stores HW_SerialPort instead.
                    WriteLog("IntegratedScale.frmHardwareOptions.LoadSettings() Selected Port Doesnt Exist, No COM ports exist.", POSLoggerSeverity.Warning)
                End If
            End If
            txtScaleCapacity.Text = getAppSetting("ScaleCapacity")
            txtScaleAccuracy.Text = getAppSetting("ScaleAccuracy")
            cmbScaleUoM.Text = getAppSetting("ScaleUOM")
        Catch ex As Exception
            WriteLog("IntegratedScale.frmHardwareOptions.LoadSettings() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub

    Friend Sub SaveSettings()
        Try

            'cbSerialPort
            If cbSerialPort.SelectedItem Is Nothing Then
                ' With no port selectable, the default port (COM1) is stored.
                setAppSetting("SerialPort", HW_SerialPort)
            Else
                setAppSetting("SerialPort", cbSerialPort.SelectedItem)
            End If

            ' Stored as the enum name that LoadSettings parses on the next load.
            setAppSetting("ScaleType", cbScaleStandard.SelectedItem)
            setAppSetting("ScaleCapacity", txtScaleCapacity.Text)
            setAppSetting("ScaleAccuracy", txtScaleAccuracy.Text)
            setAppSetting("ScaleUOM", cmbScaleUoM.Text)
            Exit Sub

        Catch ex As Exception
            WriteLog("IntegratedScale.frmHardwareOptions.SaveSettings() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub

    Private Function getAllPorts() As String()
        Try
            Dim ports() As String = System.IO.Ports.SerialPort.GetPortNames()

            ' Sorting gives a stable order, so index 0 in LoadSettings is the first port by string
            ' order.
            Array.Sort(ports)

            Return ports

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmHardwareOptions.getAllPorts() --- " & ex.Message)
            ' On failure the caller gets Nothing rather than an empty array.
            Return Nothing
        End Try
    End Function

    Private Sub btnEditSerialSettings_Click(sender As System.Object, e As System.EventArgs) Handles btnEditSerialSettings.Click
        Try
            EditSerialSettings = New frmEditSerialSettings
            ' Modal, so the reload below runs only after the dialog closes, picking up whatever it
            ' saved.
            EditSerialSettings.ShowDialog()
            EditSerialSettings.Dispose()
            LoadSettings()
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmSetupInterview.btnEditSerialSettings.Click() --- " & ex.Message)
        End Try
    End Sub

    Private Sub btnApplySettings_Click(sender As System.Object, e As System.EventArgs) Handles btnApplySettings.Click
        SaveSettings()
    End Sub

    Private Sub cbScaleStandard_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbScaleStandard.SelectedIndexChanged
        Try
            ' The Scale is used only to read its serial parameters; a SelectedItem of Nothing
            ' makes Enum.Parse throw and only the log entry is written.
            Dim tempScale As Scale = New Scale(System.Enum.Parse(GetType(Scale.ScaleTypes), cbScaleStandard.SelectedItem), currentScaleNumber)
            lblBaudRate.Text = tempScale.BaudRate
            lblDataBits.Text = tempScale.DataBits
            ' Parity and stop bits are shown by their enum names rather than their numeric values.
            lblParity.Text = System.Enum.GetName(GetType(System.IO.Ports.Parity), tempScale.Parity)
            lblStopBits.Text = System.Enum.GetName(GetType(System.IO.Ports.StopBits), tempScale.StopBits)
            ' Only this scale name shows a warning; every other choice clears the message.
            If tempScale.Name = "CAS_PD_Series_Type_2" Then
                lblScaleTypeMessage.Text = "The CAS PDII set in 'Type 2' mode is not compatible with oz"
            Else
                lblScaleTypeMessage.Text = String.Empty
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmSetupInterview.cbScaleStandard.SelectedIndexChanged() --- " & ex.Message)
        End Try
    End Sub

End Class
