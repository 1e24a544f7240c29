''' <summary>
''' Lets the user edit the serial port and read settings held through getAppSetting and
''' setAppSetting. On load the combo boxes are filled with fixed choices, then the stored values are
''' copied into the controls. The change handlers compare each control with its stored value to
''' decide whether Save is enabled. Save requires a read command and terminator characters, writes
''' every value back with the scale type set to Custom, and closes the form. Defaults writes the HW_
''' values directly and reloads them. The regex pattern is stored with angle brackets escaped and is
''' unescaped wherever it is shown or compared.
''' </summary>
Public Class frmEditSerialSettings

    Private Sub frmEditSerialSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Disabled before loading, because filling the controls in LoadFormData raises the change
        ' handlers. Those handlers only enable Save when a value differs from the stored one.
        btnSave.Enabled = False

        ' InitControls must run first: setting a combo box's Text selects a matching entry only if
        ' that item is already in the list.
        InitControls()
        LoadFormData()
    End Sub

    Private Sub frmEditSerialSettings_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

    End Sub

    Private Sub txtReadCommand_TextChanged(sender As Object, e As EventArgs) Handles txtReadCommand.TextChanged, txtTermChars.TextChanged, txtRegEx.TextChanged
        ' The pattern is stored with < and > escaped as &lt; and &gt;, so it is decoded before
        ' comparing. Save turns off again once all three boxes match the stored values.
        If Not (String.Equals(txtReadCommand.Text, getAppSetting("ReadCommand"))) _
            OrElse (Not String.Equals(txtTermChars.Text, getAppSetting("CustomTermChars"))) _
            OrElse (Not txtRegEx.Text.Equals(getAppSetting("CustomRegEx").Replace("&lt;", "<").Replace("&gt;", ">"))) Then
            btnSave.Enabled = True
        Else
            btnSave.Enabled = False
        End If
    End Sub

    Private Sub cbBaudRate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbBaudRate.SelectedIndexChanged
        ' Unlike the text box handler, this only ever turns Save on. Picking the stored value
        ' again leaves it enabled, and the three handlers below behave the same way.
        If Not CType(cbBaudRate.SelectedItem, String).Equals(getAppSetting("BaudRate")) Then btnSave.Enabled = True
    End Sub

    Private Sub cbDataBits_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbDataBits.SelectedIndexChanged
        If Not CType(cbDataBits.SelectedItem, String).Equals(getAppSetting("DataBits")) Then btnSave.Enabled = True
    End Sub

    Private Sub cbParity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbParity.SelectedIndexChanged
        If Not CType(cbParity.SelectedItem, String).Equals(getAppSetting("Parity")) Then btnSave.Enabled = True
    End Sub

    Private Sub cbStopBits_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbStopBits.SelectedIndexChanged
        If Not CType(cbStopBits.SelectedItem, String).Equals(getAppSetting("StopBits")) Then btnSave.Enabled = True
    End Sub

    Private Sub btnDefaults_Click(sender As Object, e As EventArgs) Handles btnDefaults.Click
        Try
            'Load the Standard Default Serial Port Settings
            setAppSetting("ScaleType", System.Enum.GetName(GetType(Scale.ScaleTypes), HW_ScaleType))
            setAppSetting("SerialPort", HW_SerialPort)
            setAppSetting("BaudRate", HW_BaudRate)
            setAppSetting("DataBits", HW_DataBits)
            setAppSetting("Parity", System.Enum.GetName(GetType(System.IO.Ports.Parity), HW_Parity))
            setAppSetting("StopBits", System.Enum.GetName(GetType(System.IO.Ports.StopBits), HW_StopBits))
            setAppSetting("ReadCommand", HW_ReadCommand)
            setAppSetting("CustomTermChars", HW_TermChars)
            ' Escaped the same way as in SaveFormData, so LoadFormData's unescape recovers the
            ' pattern. For example, (?<n>\d+) is stored as (?&lt;n&gt;\d+).
            setAppSetting("CustomRegEx", HW_RegEx.Replace("<", "&lt;").Replace(">", "&gt;"))


            LoadFormData()
            ' Pressing Save after Defaults rewrites ScaleType as Custom, replacing the default
            ' type written above.
            btnSave.Enabled = True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmEditSerialSettings.btnDefaults.Click() --- " & ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closes without calling SaveFormData, so changes made only in the controls are dropped.
        Me.Dispose()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Only these two boxes are required; an empty regex pattern passes.
        If txtReadCommand.Text.Length = 0 Then
            MsgBox("Must enter a Read Command.", MsgBoxStyle.OkOnly, "Incomplete Information")
            Exit Sub
        ElseIf txtTermChars.Text.Length = 0 Then
            MsgBox("Must enter Term. Chars.", MsgBoxStyle.OkOnly, "Incomplete Information")
            Exit Sub
        End If

        ' The form closes whatever SaveFormData returns; a failed write shows up only in the error
        ' log.
        SaveFormData()
        Me.Dispose()
    End Sub

    Private Sub InitControls()
        Try
            With cbBaudRate
                .Items.Clear()
                .Items.Add("300")
                .Items.Add("600")
                .Items.Add("1200")
                .Items.Add("2400")
                .Items.Add("4800")
                .Items.Add("9600")
                .Items.Add("14400")
                .Items.Add("28800")
                .Items.Add("38400")
                .Items.Add("115200")
            End With

            With cbDataBits
                .Items.Clear()
                .Items.Add("7")
                .Items.Add("8")
                .Items.Add("9")
            End With


            With cbParity
                .Items.Clear()
                ' Entries match System.IO.Ports.Parity names, the form btnDefaults stores through
                ' Enum.GetName, so a stored value selects its entry when loaded.
                .Items.Add("None")
                .Items.Add("Odd")
                .Items.Add("Even")
                .Items.Add("Mark")
                .Items.Add("Space")
            End With

            ' Item names must match System.IO.Ports.StopBits names, for the same reason. None is not
            ' offered: a serial port does not take it.
            With cbStopBits
                .Items.Clear()
                .Items.Add("One")
                .Items.Add("Two")
                .Items.Add("OnePointFive")
            End With
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmEditSerialSettings.InitControls() --- " & ex.Message)
        End Try
    End Sub

    Private Sub LoadFormData()
        Try
            ' The label reads Custom whatever ScaleType is stored, since SaveFormData always
            ' stores Custom.
            lblScaleStandard.Text = "Scale Type: Custom"
            cbBaudRate.Text = getAppSetting("BaudRate")
            cbDataBits.Text = getAppSetting("DataBits")
            cbParity.Text = getAppSetting("Parity")
            cbStopBits.Text = getAppSetting("StopBits")
            txtReadCommand.Text = getAppSetting("ReadCommand")
            txtTermChars.Text = getAppSetting("CustomTermChars")
            txtRegEx.Text = getAppSetting("CustomRegEx").Replace("&lt;", "<").Replace("&gt;", ">")
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmEditSerialSettings.LoadFormData() --- " & ex.Message)
        End Try
    End Sub

    Private Function SaveFormData() As Boolean
        Try
            ' Every save sets ScaleType to Custom, whichever values were chosen.
            setAppSetting("ScaleType", System.Enum.GetName(GetType(Scale.ScaleTypes), Global.GarvoMex.Scale.ScaleTypes.Custom))
            setAppSetting("BaudRate", cbBaudRate.SelectedItem)
            setAppSetting("DataBits", cbDataBits.SelectedItem)
            setAppSetting("Parity", cbParity.SelectedItem)
            setAppSetting("StopBits", cbStopBits.SelectedItem)
            setAppSetting("ReadCommand", txtReadCommand.Text)
            setAppSetting("CustomTermChars", txtTermChars.Text)
            setAppSetting("CustomRegEx", txtRegEx.Text.Replace("<", "&lt;").Replace(">", "&gt;"))

            Return True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- frmEditSerialSettings.SaveFormData() --- " & ex.Message)
            ' Returns False after logging; no message is shown to the user.
            Return False
        End Try
    End Function
End Class
