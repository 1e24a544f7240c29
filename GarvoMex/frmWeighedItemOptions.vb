' Shows the weighed-item and integrated-scale settings from APP_Config in this form's controls and
' writes them back by the same keys. The Load handler fills each combo's list first and only then
' selects the stored value, since a selection can only land on an item already in the list.
' SaveSettings corrects bad decimal-place and tare text, then writes every control back. Paired
' conversion functions turn stored field codes into combo captions and back, so each pair must
' change together. The quantity-discount checkbox enables or disables the action combo, both on
' load and whenever it changes.
Imports System.ComponentModel

Public Class frmWeighedItemOptions

    Private Sub frmWeighedItemOptions_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        LoadSettings()
    End Sub

    Private Sub LoadSettings()

        Try
            ' Clearing first keeps a repeated load from listing each caption twice.
            cbSearchField.Items.Clear()
            cbSearchField.Items.Add("Name")
            cbSearchField.Items.Add("Description")
            cbSearchField.Items.Add("Attribute")
            cbSearchField.Items.Add("Size")

            txtSearchText.Text = APP_Config.getAppSetting("ScaleSearchText")
            ' The stored code is turned back into its caption, so "Attr" selects "Attribute"; an
            ' empty or unknown code selects "Description".
            cbSearchField.SelectedItem = ConvertQBFieldToSearchTerm(APP_Config.getAppSetting("ScaleSearchField"))

            cbUOM.Items.Clear()
            ' With units off, a single disabled placeholder is shown; saving then stores "Not In
            ' Use", because ConvertUOMToQBField returns any caption unchanged.
            If APP_Globals.IsUsingUOM = False Then
                cbUOM.Items.Add("Not In Use")
                cbUOM.SelectedIndex = 0
                cbUOM.Enabled = False
                Label5.Enabled = False
            Else
                cbUOM.Items.Add("All")
                For Each unit As String In APP_Globals.AvailableUnits
                    cbUOM.Items.Add(unit)
                Next
                ' An empty stored unit selects "All", the entry added just above.
                cbUOM.SelectedItem = ConvertQBFieldToUOM(APP_Config.getAppSetting("ScaleUoMValue"))
                cbUOM.Enabled = True
                Label5.Enabled = True
            End If

            txtTare.Text = APP_Config.getAppSetting("GlobalTare")
            ' A stored tare that is empty or not a number, such as "abc", is shown as "0.0".
            If String.IsNullOrEmpty(txtTare.Text) Then
                txtTare.Text = "0.0"
            ElseIf IsNumeric(txtTare.Text) = False Then
                txtTare.Text = "0.0"
            End If

            ' The stored value is shown as is; its 2 to 5 range is checked only when saving.
            txtDecimalPlaces.Text = APP_Config.getAppSetting("DecimalPlaces")

            ' A Boolean setting is checked only when its stored text is "True"; an empty one reads
            ' as unchecked, so loading goes on.
            ckEnableIntegratedScale.Checked = (APP_Config.getAppSetting("EnableScale") = "True")
            ckPromptTare.Checked = (APP_Config.getAppSetting("PromptForTare") = "True")
            ckAllowManualTare.Checked = (APP_Config.getAppSetting("AllowManualTares") = "True")
            ckQuantityDiscount.Checked = (APP_Config.getAppSetting("UseQuantityDiscounts") = "True")
            chkRecordTareInDesc.Checked = (APP_Config.getAppSetting("RecordTareInDesc") = "True")
            chkAssumeDecimal.Checked = (APP_Config.getAppSetting("AssumeDecimal") = "True")
            txtAssumeDecimalLocation.Text = APP_Config.getAppSetting("AssumeDecimalLocation")
            chkEnableDiscoScaleMode.Checked = (APP_Config.getAppSetting("EnableDiscoScaleMode") = "True")

            cbAction.Items.Clear()
            cbAction.Items.Add("Prompt for Action")
            cbAction.Items.Add("Use Lower UoM Price")
            cbAction.Items.Add("Use Higher UoM Price")
            ' Must come after the three captions are added so the selection can match one of them.
            cbAction.SelectedItem = ConvertActionToCombo()

            ' Set here directly because CheckedChanged is raised only when Checked actually
            ' changes, so a setting that stays unchecked would not run the handler.
            lblAction.Enabled = ckQuantityDiscount.Checked
            cbAction.Enabled = ckQuantityDiscount.Checked

        Catch ex As Exception
            ' An exception skips the rest of loading, so the controls after the failing step keep
            ' whatever they held before.
            APP_Common.WriteLog("IntegratedScale.frmWeighedItemOptions.LoadSettings() " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try

    End Sub

    Friend Sub SaveSettings()
        Try

            ' After the message, bad text is replaced with "2" so the CInt below cannot throw; for
            ' example "7" gives the message and stores 2.
            If ValidateDecimalPlaces() = False Then txtDecimalPlaces.Text = "2"
            ' The same for the tare, so that CDec below does not stop the save part way: text that
            ' is no number is stored as "0.0", as LoadSettings shows such a stored tare.
            If IsNumeric(txtTare.Text) = False Then
                MsgBox("Tare must be a number")
                txtTare.Text = "0.0"
            End If

            ' CStr of a Boolean gives "True" or "False", the same text as ToString and the form
            ' LoadSettings compares against.
            APP_Config.setAppSetting("EnableScale", CStr(ckEnableIntegratedScale.Checked))
            ' If nothing is selected, the empty value falls to Case Else and "Desc2" is stored.
            APP_Config.setAppSetting("ScaleSearchField", ConvertSearchTermToQBField(cbSearchField.SelectedItem))
            APP_Config.setAppSetting("ScaleSearchText", txtSearchText.Text)
            APP_Config.setAppSetting("ScaleUoMValue", ConvertUOMToQBField(CStr(cbUOM.SelectedItem)))
            APP_Config.setAppSetting("GlobalTare", CDec(txtTare.Text))
            APP_Config.setAppSetting("DecimalPlaces", CInt(txtDecimalPlaces.Text))
            APP_Config.setAppSetting("UseQuantityDiscounts", ckQuantityDiscount.Checked.ToString())
            APP_Config.setAppSetting("PromptForTare", ckPromptTare.Checked.ToString())
            APP_Config.setAppSetting("AllowManualTares", ckAllowManualTare.Checked.ToString())
            APP_Config.setAppSetting("RecordTareInDesc", chkRecordTareInDesc.Checked.ToString())
            APP_Config.setAppSetting("AssumeDecimal", chkAssumeDecimal.Checked.ToString())
            APP_Config.setAppSetting("AssumeDecimalLocation", txtAssumeDecimalLocation.Text)
            APP_Config.setAppSetting("EnableDiscoScaleMode", chkEnableDiscoScaleMode.Checked.ToString())
            ' The first caption is stored as "Prompt"; on load, any value other than "Upper" or
            ' "Lower" maps back to it.
            APP_Config.setAppSetting("QtyDiscAction", ConvertComboToAction())

        Catch ex As Exception
            ' Each setting is written separately, so a failure part way leaves the earlier keys
            ' saved and the later ones unchanged.
            APP_Common.WriteLog("IntegratedScale.frmWeighedItemOptions.SaveSettings() " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try
    End Sub

    Private Function ValidateDecimalPlaces() As Boolean
        ' AndAlso lets CInt run only on numeric text; CInt rounds, so "3.6" becomes 4 and passes,
        ' and 4 is what gets stored.
        If IsNumeric(txtDecimalPlaces.Text) = True AndAlso CInt(txtDecimalPlaces.Text) <= 5 AndAlso CInt(txtDecimalPlaces.Text) >= 2 Then
            Return True
        End If
        MsgBox("Decimal Places must be a value between 2 and 5")
        Return False
    End Function

    ''' <summary>
    ''' Inverse of ConvertQBFieldToSearchTerm: "Description" and any caption not listed map to
    ''' "Desc2", which loads back as "Description".
    ''' </summary>
    Private Function ConvertSearchTermToQBField(ByVal comboItem As String) As String
        Try
            Select Case comboItem
                Case "Name"
                    Return "Desc1"
                Case "Attribute"
                    Return "Attr"
                Case "Size"
                    Return "Size"
                Case Else
                    Return "Desc2"
            End Select
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() + " --- frmWeighedItemOptions.ConvertSearchTermToQBField() --- " + ex.Message)
            Return String.Empty
        End Try
    End Function

    Private Function ConvertQBFieldToSearchTerm(ByVal fieldName As String) As String
        Try
            Select Case fieldName
                Case "Desc1"
                    Return "Name"
                Case "Attr"
                    Return "Attribute"
                Case "Size"
                    Return "Size"
                Case Else
                    Return "Description"
            End Select
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() + " --- frmWeighedItemOptions.ConvertQBFieldToSearchTerm() --- " + ex.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Every caption, "All" included, is returned unchanged, so the stored value is the caption
    ''' itself.
    ''' </summary>
    Private Function ConvertUOMToQBField(ByVal comboItem As String) As String
        Try
            Select Case comboItem
                Case "All"
                    Return "All"
                Case Else
                    Return comboItem
            End Select
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() + " --- frmWeighedItemOptions.ConvertUOMToQBField() --- " + ex.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Both an empty value and "All" load as "All", so the two cannot be told apart on screen.
    ''' </summary>
    Private Function ConvertQBFieldToUOM(ByVal fieldName As String) As String
        Try
            If fieldName = String.Empty Then
                Return "All"
            Else
                Return fieldName
            End If
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() + " --- frmWeighedItemOptions.ConvertQBFieldToUOM() --- " + ex.Message)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored setting itself rather than taking a parameter, unlike the other
    ''' conversions.
    ''' </summary>
    Private Function ConvertActionToCombo() As String
        Select Case APP_Config.getAppSetting("QtyDiscAction")
            Case "Upper"
                Return "Use Higher UoM Price"
            Case "Lower"
                Return "Use Lower UoM Price"
            Case Else
                Return "Prompt for Action"
        End Select
    End Function

    ''' <summary>
    ''' Mirror of ConvertActionToCombo; nothing selected also gives "Prompt".
    ''' </summary>
    Private Function ConvertComboToAction() As String
        Select Case cbAction.SelectedItem
            Case "Use Higher UoM Price"
                Return "Upper"
            Case "Use Lower UoM Price"
                Return "Lower"
            Case Else
                Return "Prompt"
        End Select
    End Function

    ''' <summary>
    ''' Only enables or disables the combo; its selection is kept and still saved while it is
    ''' disabled.
    ''' </summary>
    Private Sub ckQuantityDiscount_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckQuantityDiscount.CheckedChanged
        lblAction.Enabled = ckQuantityDiscount.Checked
        cbAction.Enabled = ckQuantityDiscount.Checked
    End Sub


End Class
