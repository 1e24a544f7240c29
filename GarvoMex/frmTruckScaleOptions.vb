Imports GarvoMex.APP_Common
Imports GarvoMex.APP_Config

''' <summary>
''' The "Truck Scale Options" page of the setup interview: the settings of the config file's
''' Scrap Functions section.
''' </summary>
Public Class frmTruckScaleOptions

    Private Sub frmTruckScaleOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadSettings()
    End Sub

    ''' <summary>
    ''' Reads every setting into its control. A Boolean setting is checked only when its stored text
    ''' is "True", and an empty number reads as 0, so one empty setting leaves the later controls
    ''' their stored values.
    ''' </summary>
    Private Sub LoadSettings()
        Try
            Me.ckAllowScrapFunctions.Checked = (getAppSetting("AllowScrapFunctions") = "True")
            Me.txtScrapItemNumberField.Text = getAppSetting("ScrapItemNumberField")
            Me.txtSurchargeSearchText.Text = getAppSetting("SurchargeSearchText")
            Me.txtSurchargePercentFieldName.Text = getAppSetting("SurchargePercentFieldName")
            Me.cbTruckScaleMode.SelectedItem = getAppSetting("TruckScaleMode")
            Me.nudDaysTillTareExpires.Value = CDec(Val(getAppSetting("DaysTillTareExpires")))
            Me.ckEnableOriginDestination.Checked = (getAppSetting("EnableOriginDestination") = "True")
            Me.nudSoConversionDelay.Value = CDec(Val(getAppSetting("SoConversionDelay")))
        Catch ex As Exception
            WriteLog("IntegratedScale.frmTruckScaleOptions.LoadSettings() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every control back. With no mode selected, TruckScaleMode keeps its stored value.
    ''' </summary>
    Friend Sub SaveSettings()
        Try
            setAppSetting("AllowScrapFunctions", Me.ckAllowScrapFunctions.Checked.ToString)
            setAppSetting("ScrapItemNumberField", Me.txtScrapItemNumberField.Text)
            setAppSetting("SurchargeSearchText", Me.txtSurchargeSearchText.Text)
            setAppSetting("SurchargePercentFieldName", Me.txtSurchargePercentFieldName.Text)
            If Me.cbTruckScaleMode.SelectedItem IsNot Nothing Then setAppSetting("TruckScaleMode", Me.cbTruckScaleMode.SelectedItem.ToString)
            setAppSetting("DaysTillTareExpires", CInt(Me.nudDaysTillTareExpires.Value).ToString)
            setAppSetting("EnableOriginDestination", Me.ckEnableOriginDestination.Checked.ToString)
            setAppSetting("SoConversionDelay", CInt(Me.nudSoConversionDelay.Value).ToString)
        Catch ex As Exception
            WriteLog("IntegratedScale.frmTruckScaleOptions.SaveSettings() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub
End Class
