' Presents the random-weight and voucher label options as checkboxes and radio buttons, loads them
' from application settings when the form opens, and writes them back through SaveSettings.
' Boolean options are stored as the text "True" or "False". Each group of three label radio
' buttons is stored in a single key as "False", "True" or "None". Two CheckedChanged handlers
' enable or disable dependent checkboxes, and because LoadSettings assigns Checked values, the
' enable-features handler can run during loading.
Imports GarvoMex.APP_Common
Imports GarvoMex.APP_Config

Public Class frmRandomWeight

    Private Sub frmRandomWeight_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs when the form first loads, replacing whatever values the controls held before it
        ' with the stored settings.
        LoadSettings()

    End Sub
    ''' <summary>
    ''' Reads every setting into its control. A Boolean setting is checked only when its stored text
    ''' is "True", as SaveSettings writes it; an empty or missing one reads as unchecked, and the
    ''' controls after it still get their stored values.
    ''' </summary>
    Private Sub LoadSettings()
        Try
            ' Changing Checked here raises CheckedChanged, so a stored "True" on a form that
            ' starts unchecked also enables the reverse-quantity and price-enforcement boxes
            ' through the handler below.
            Me.ckEnableRandomWeightFeatures.Checked = (getAppSetting("EnableRandomWeight") = "True")
            Me.chkUseExpandedTotalPrice.Checked = (getAppSetting("UseExpandedTotalPrice") = "True")
            Me.chkUseExpandedTotalPriceItemSKU.Checked = (getAppSetting("UseExpandedTotalPriceItemSKU") = "True")
            Me.chkLookupMatchingUPC.Checked = (getAppSetting("LookupMatchingUPC") = "True")

            Me.chkEnableCustomLotTracking.Checked = (getAppSetting("EnableCustomLotTrackingFormat") = "True")

            ' This is a three-way key: "False" selects price, "True" selects weight and "None"
            ' selects item only. Any other text, including an empty value, checks no radio button
            ' here and leaves the group as it was.
            If getAppSetting("TagsContainWeight") = "False" Then
                Me.optLabelsContainPrice.Checked = True
            ElseIf getAppSetting("TagsContainWeight") = "True" Then
                Me.optLabelsContainWeight.Checked = True
            ElseIf getAppSetting("TagsContainWeight") = "None" Then
                Me.optLabelsContainOnlyItem.Checked = True
            End If

            Me.ckReverseQtyCalc.Checked = (getAppSetting("UseReverseQtyCalc") = "True")
            Me.ckUsePriceEnforcement.Checked = (getAppSetting("UsePriceEnforcement") = "True")
            Me.chkLabelsIncludeTax.Checked = (getAppSetting("TagsIncludeTax") = "True")
            Me.chkWeightLabels3Decimal.Checked = (getAppSetting("ThreeDecimalPlaceRandomWeight") = "True")

            If getAppSetting("VoucherTagsContainWeight") = "False" Then
                Me.optVoucherLabelsContainPrice.Checked = True
            ElseIf getAppSetting("VoucherTagsContainWeight") = "True" Then
                Me.optVoucherLabelsContainWeight.Checked = True
            ElseIf getAppSetting("VoucherTagsContainWeight") = "None" Then
                Me.optVoucherLabelsContainOnlyItem.Checked = True
            End If

            Me.ckVoucherReverseQtyCalc.Checked = (getAppSetting("VoucherUseReverseQtyCalc") = "True")
            Me.ckVoucherUsePriceEnforcement.Checked = (getAppSetting("VoucherUsePriceEnforcement") = "True")
            Me.chkVoucherLabelsIncludeTax.Checked = (getAppSetting("VoucherTagsIncludeTax") = "True")
            Me.chkVoucherWeightLabels3Decimal.Checked = (getAppSetting("VoucherThreeDecimalPlaceRandomWeight") = "True")
        Catch ex As Exception
            ' An exception on any key stops loading at that point, so the controls after it keep
            ' the values they had. The error is only logged, with the method name as prefix.
            WriteLog("IntegratedScale.frmRandomWeight.LoadSettings() " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each control back under the same key LoadSettings reads. Boolean.ToString gives
    ''' "True" or "False", which matches the comparisons there; for example, a checked
    ''' chkLookupMatchingUPC stores "True" under LookupMatchingUPC.
    ''' </summary>
    Friend Sub SaveSettings()
        Try
            setAppSetting("EnableRandomWeight", Me.ckEnableRandomWeightFeatures.Checked.ToString)
            setAppSetting("UseExpandedTotalPrice", Me.chkUseExpandedTotalPrice.Checked.ToString)
            setAppSetting("UseExpandedTotalPriceItemSKU", Me.chkUseExpandedTotalPriceItemSKU.Checked.ToString)
            setAppSetting("LookupMatchingUPC", Me.chkLookupMatchingUPC.Checked.ToString)
            setAppSetting("EnableCustomLotTrackingFormat", Me.chkEnableCustomLotTracking.Checked.ToString)

            ' If none of the three buttons is checked, TagsContainWeight is not written and keeps
            ' its stored value.
            If Me.optLabelsContainPrice.Checked = True Then
                setAppSetting("TagsContainWeight", "False")
            ElseIf Me.optLabelsContainWeight.Checked = True Then
                setAppSetting("TagsContainWeight", "True")
            ElseIf Me.optLabelsContainOnlyItem.Checked = True Then
                setAppSetting("TagsContainWeight", "None")
            End If

            setAppSetting("UseReverseQtyCalc", Me.ckReverseQtyCalc.Checked.ToString)
            setAppSetting("UsePriceEnforcement", Me.ckUsePriceEnforcement.Checked.ToString)
            setAppSetting("TagsIncludeTax", Me.chkLabelsIncludeTax.Checked.ToString)
            setAppSetting("ThreeDecimalPlaceRandomWeight", Me.chkWeightLabels3Decimal.Checked.ToString)

            If Me.optVoucherLabelsContainPrice.Checked = True Then
                setAppSetting("VoucherTagsContainWeight", "False")
            ElseIf Me.optVoucherLabelsContainWeight.Checked = True Then
                setAppSetting("VoucherTagsContainWeight", "True")
            ElseIf Me.optVoucherLabelsContainOnlyItem.Checked = True Then
                setAppSetting("VoucherTagsContainWeight", "None")
            End If

            setAppSetting("VoucherUseReverseQtyCalc", Me.ckVoucherReverseQtyCalc.Checked.ToString)
            setAppSetting("VoucherUsePriceEnforcement", Me.ckVoucherUsePriceEnforcement.Checked.ToString)
            setAppSetting("VoucherTagsIncludeTax", Me.chkVoucherLabelsIncludeTax.Checked.ToString)
            setAppSetting("VoucherThreeDecimalPlaceRandomWeight", Me.chkVoucherWeightLabels3Decimal.Checked.ToString)

        Catch ex As Exception
            ' Keys written before the failure stay written and the rest are skipped, so the saved
            ' settings can end up partly updated.
            WriteLog("IntegratedScale.frmRandomWeight.SaveSettings() " & ex.Message, POSLoggerSeverity.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Reverse-quantity and price-enforcement follow the master switch. Only their Enabled state
    ''' changes, not their Checked value, so SaveSettings still stores whatever they hold.
    ''' </summary>
    Private Sub ckEnableRandomWeightFeatures_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckEnableRandomWeightFeatures.CheckedChanged
        Me.ckReverseQtyCalc.Enabled = Me.ckEnableRandomWeightFeatures.Checked
        Me.ckUsePriceEnforcement.Enabled = Me.ckEnableRandomWeightFeatures.Checked
    End Sub

    ''' <summary>
    ''' Choosing weight labels clears and locks the tax, reverse-quantity and price-enforcement
    ''' boxes, so those settings save as "False". Any other choice unlocks them without restoring
    ''' their earlier values. This handler and the enable-features handler both set Enabled on the
    ''' same two boxes, so those boxes end up in the state set by whichever handler ran last.
    ''' </summary>
    Private Sub optLabelsContainWeight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.optLabelsContainWeight.Checked Then
            Me.chkLabelsIncludeTax.Checked = False
            Me.ckReverseQtyCalc.Checked = False
            Me.ckUsePriceEnforcement.Checked = False

            Me.chkLabelsIncludeTax.Enabled = False
            Me.ckReverseQtyCalc.Enabled = False
            Me.ckUsePriceEnforcement.Enabled = False
        Else
            Me.chkLabelsIncludeTax.Enabled = True
            Me.ckReverseQtyCalc.Enabled = True
            Me.ckUsePriceEnforcement.Enabled = True
        End If

    End Sub


End Class
