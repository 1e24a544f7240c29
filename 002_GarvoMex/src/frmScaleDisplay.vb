' Shows a small always-visible weight readout window that sits over another window, identified by
' POShandle, and jumps between that window's top-left and top-right corners whenever the mouse
' enters it. Load builds the weight labels, named "lblWeight" plus a scale number, and an optional
' capacity label. UpdateWeight later finds a weight label by that name and writes the formatted
' reading to it. SetPoints must run before SwitchSides or CheckPosition, because it computes the
' two corner positions they use. Show, hide and update calls from other threads are queued onto
' the UI thread with BeginInvoke.
Imports System.Runtime.InteropServices
Imports GarvoMex.APP_Globals

Public Class frmScaleDisplay
    Private Delegate Sub ShowFormWindow(ByRef form As Form)
    Private Delegate Sub HideFormWindow(ByRef form As Form)
    Private Delegate Sub updateWeightLabel(ByRef PassedLabel As Label, ByVal weight As String, ByVal uom As String)

    Private leftLocation As Point
    Private rightLocation As Point
    Private atLeft As Boolean
    Private KeepPosInFocus As Boolean

    ''' <summary>
    ''' Declared without a type, so it holds a boxed Color and must be cast back with CType wherever
    ''' it is used.
    ''' </summary>
    Dim SelectedColor = Color.DarkGray

    Public Sub New(ByVal _KeepPosInFocus As Boolean)
        InitializeComponent()
        KeepPosInFocus = _KeepPosInFocus
    End Sub

    Private Sub frmScaleDisplay_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Each label's name carries its index, because UpdateWeight finds a label by
            ' rebuilding that name. For index 1 the label sits at the top-left. An index with (i
            ' Mod 3) = 1 starts a new column to the right of label i-3, and any other index stacks
            ' 15 px below label i-1.
            For i As Integer = 1 To 1
                Dim lblWeight As New Label
                lblWeight.Name = "lblWeight" & i.ToString
                lblWeight.Height = 26
                lblWeight.Width = 80
                lblWeight.BorderStyle = BorderStyle.None
                lblWeight.BackColor = Color.Black
                lblWeight.ForeColor = Color.Lime
                lblWeight.TextAlign = ContentAlignment.TopCenter
                lblWeight.AutoSize = True
                lblWeight.Font = New Font("Microsoft Sans Serif", 14, FontStyle.Bold)
                ' Both handlers are attached to every label because the labels cover most of the
                ' form, so the form's own MouseEnter would rarely fire.
                AddHandler lblWeight.Click, New EventHandler(AddressOf lblWeight_Click)
                AddHandler lblWeight.MouseEnter, New EventHandler(AddressOf lblWeight_MouseEnter)

                If i = 1 Then
                    lblWeight.Location = New Point(1, 10)
                Else
                    If (i Mod 3) = 1 Then
                        For Each ctrl As Control In Me.Controls
                            If ctrl.Name = "lblWeight" & (i - 3).ToString Then
                                lblWeight.Location = New Point(ctrl.Right + 5, ctrl.Top)
                            End If
                        Next
                    Else
                        For Each ctrl As Control In Me.Controls
                            If ctrl.Name = "lblWeight" & (i - 1).ToString Then
                                lblWeight.Location = New Point(ctrl.Left, ctrl.Bottom + 15)
                            End If
                        Next
                    End If
                End If

                Me.Controls.Add(lblWeight)
            Next

            ' CBool throws if the setting is missing or not boolean text. The Catch then logs the
            ' error and skips the capacity label.
            If CBool(APP_Config.getAppSetting("DisableNTEPFeatures")) = False Then
                Me.Text = "Scale - CoC# 11-044"

                Dim lblCapacity As New Label
                lblCapacity.Name = "lblScaleCapacity"
                lblCapacity.Height = 10
                lblCapacity.Width = 80
                lblCapacity.BorderStyle = BorderStyle.None
                lblCapacity.BackColor = Color.Black
                lblCapacity.ForeColor = Color.Lime
                lblCapacity.TextAlign = ContentAlignment.TopCenter
                lblCapacity.AutoSize = True
                lblCapacity.Font = New Font("Microsoft Sans Serif", 7, FontStyle.Regular)
                ' Builds text such as "Capacity: {capacity} {uom} x {accuracy} {uom}", with the
                ' unit repeated through placeholder {1}.
                lblCapacity.Text = String.Format("Capacity: {0} {1} x {2} {1}",
                            APP_Config.getAppSetting("ScaleCapacity"), APP_Config.getAppSetting("ScaleUOM"), APP_Config.getAppSetting("ScaleAccuracy"))
                lblCapacity.Location = New Point(1, 40)

                AddHandler lblCapacity.MouseEnter, New EventHandler(AddressOf lblWeight_MouseEnter)

                Me.Controls.Add(lblCapacity)
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.Load() --- " & ex.Message)
        End Try
    End Sub

    Public Sub ClearSelectedScale()

        ' Resets every label, including the capacity label, so no scale stays highlighted.
        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is Label Then
                ctrl.BackColor = Color.Black
            End If
        Next

    End Sub

    Private Sub lblWeight_Click(sender As Object, e As EventArgs)

        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is Label Then
                ctrl.BackColor = Color.Black
            End If
        Next

        ' Only the clicked label is highlighted, because all labels were set back to black just
        ' above.
        DirectCast(sender, Label).BackColor = CType(SelectedColor, Color)

    End Sub

    Private Sub ScaleDisplay_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Corner positions depend on the current size of this form and of the target window,
            ' so they are computed only once the form is shown.
            SetPoints()
            Me.Location = leftLocation
            atLeft = True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.Shown() --- " & ex.Message)
        End Try
    End Sub

    Private Sub lblWeight_MouseEnter(sender As Object, e As EventArgs)
        Try
            SetPoints()
            ' Moving to the opposite corner keeps the readout out from under the pointer.
            SwitchSides()
            If KeepPosInFocus Then CheckFocus()
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.lblWeight.MouseEnter() --- " & ex.Message)
        End Try
    End Sub

    Private Sub frmScaleDisplay_MouseEnter(sender As Object, e As EventArgs) Handles MyBase.MouseEnter
        Try
            SetPoints()
            SwitchSides()
            If KeepPosInFocus Then CheckFocus()
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.MouseEnter() --- " & ex.Message)
        End Try
    End Sub

    Public Sub ShowWindow()
        If InvokeRequired Then
            ' BeginInvoke does not wait, so the window may still be hidden when this method
            ' returns.
            Me.BeginInvoke(New ShowFormWindow(AddressOf showThisWindow), New Object() {Me})
        Else
            showThisWindow(DirectCast(Me, Form))
        End If
    End Sub

    Private Sub showThisWindow(ByRef form As Form)
        If Not form.Visible Then
            form.Visible = True
        End If
    End Sub

    Public Sub HideWindow()
        If InvokeRequired Then
            Me.BeginInvoke(New HideFormWindow(AddressOf hideThisWindow), New Object() {Me})
        Else
            hideThisWindow(DirectCast(Me, Form))
        End If
    End Sub

    Private Sub hideThisWindow(ByRef form As Form)
        If form.Visible Then
            form.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' If no label matches ScaleNumber, the reading is silently dropped.
    ''' </summary>
    Public Sub UpdateWeight(ByRef ScaleNumber As Integer, ByVal weight As String, ByVal uom As String)
        Dim weightlbl As Label = Nothing

        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is Label Then
                If ctrl.Name = "lblWeight" & ScaleNumber.ToString Then
                    weightlbl = DirectCast(ctrl, Label)
                    Exit For
                End If
            End If
        Next

        If Not weightlbl Is Nothing Then
            If weightlbl.InvokeRequired Then
                ' The call is queued on the form's thread with the label, weight and unit as
                ' arguments, matching the updateWeightLabel delegate signature.
                Me.BeginInvoke(New updateWeightLabel(AddressOf updateWTlbl), New Object() {weightlbl, weight, uom})
            Else
                updateWTlbl(weightlbl, weight, uom)
            End If
        End If

    End Sub

    Private Sub updateWTlbl(ByRef PassedLabel As Label, ByVal weight As String, ByVal uom As String)
        Try
            ' Non-numeric text is shown exactly as received.
            If Not IsNumeric(weight) Then
                If Not PassedLabel.Text.Equals(weight) Then PassedLabel.Text = weight
            Else
                ' The reading is scaled by 100, rounded to a whole number, then divided back,
                ' giving two decimals. Math.Round rounds halves to even, so "7.125" gives 712.5,
                ' then 712, and shows as "7.12" followed by the lowercased unit. The Floor has no
                ' effect because its input is already whole.
                Dim strNewWeight As String = Math.Round(Math.Floor(Math.Round((CDbl(weight)) * 100, 0)) / 100, 2) & " " & uom.ToLower.Trim
                ' The text is only assigned when it changes, which avoids repainting on every
                ' identical reading.
                If Not PassedLabel.Text.Equals(strNewWeight) Then
                    PassedLabel.Text = strNewWeight
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.updateWTlbl() --- " & ex.Message)
        End Try
    End Sub

    Private Sub SetPoints()
        Try
            ' GetWindowPlacement requires the structure's length field to be filled in before the
            ' call.
            POSplacement.Length = Marshal.SizeOf(POSplacement)
            GetWindowPlacement(POShandle, POSplacement)

            If POSplacement.showCmd = ShowWindow_Commands.Normal Then
                POSTop = POSplacement.rcNormalPosition.Top
                POSLeft = POSplacement.rcNormalPosition.Left
                POSRight = POSplacement.rcNormalPosition.Right
                POSwidth = POSplacement.rcNormalPosition.Right - POSplacement.rcNormalPosition.Left
                POSheight = POSplacement.rcNormalPosition.Bottom - POSplacement.rcNormalPosition.Top
                POSshwcmd = POSplacement.showCmd
                ' Places the form 10 px inside the target window's top corners. For example, with
                ' left 100, right 900, top 50 and a form 200 px wide, the left corner is (110,60)
                ' and the right corner is (690,60).
                leftLocation = New Point(POSLeft + 10, POSTop + 10)
                rightLocation = New Point(POSRight - Me.Width - 10, POSTop + 10)
            Else
                ' When the target window is not in its normal state, the primary screen's working
                ' area is used instead of its rectangle.
                POSTop = 0
                POSLeft = 0
                POSRight = Screen.PrimaryScreen.WorkingArea.Width
                POSwidth = Screen.PrimaryScreen.WorkingArea.Width
                POSheight = Screen.PrimaryScreen.WorkingArea.Height
                POSshwcmd = POSplacement.showCmd
                leftLocation = New Point(10, 10)
                rightLocation = New Point(Screen.PrimaryScreen.WorkingArea.Width - Me.Width - 10, 10)
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.SetPoints() --- " & ex.Message)
        End Try
    End Sub

    Private Sub CheckPosition()
        Try
            GetWindowPlacement(POShandle, POSplacement)

            ' The cached POS values come from the last SetPoints call, so any difference means the
            ' target window has moved, been resized or changed state.
            If Not POSTop = POSplacement.rcNormalPosition.Top _
               Or Not POSLeft = POSplacement.rcNormalPosition.Left _
               Or Not POSRight = POSplacement.rcNormalPosition.Right _
               Or Not POSshwcmd = POSplacement.showCmd Then
                SetPoints()

                ' Keeps the form on its current side rather than toggling it.
                If atLeft Then
                    Me.Location = leftLocation
                Else
                    Me.Location = rightLocation
                End If
            End If

            If KeepPosInFocus Then CheckFocus()

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.CheckPosition() --- " & ex.Message)
        End Try
    End Sub

    Public Sub SwitchSides()
        Try
            If atLeft Then
                Me.Location = rightLocation
                atLeft = False
            Else
                Me.Location = leftLocation
                atLeft = True
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "frmScaleDisplay.SwitchSides() --- " & ex.Message)
        End Try
    End Sub

    Public Sub CheckFocus()

        Try
            ' Acts only when this readout, not the target window, has taken the foreground.
            ' SWP_NOMOVE makes SetWindowPos ignore the position arguments.
            If GetForegroundWindow() = Me.Handle Then
                SetWindowPos(POShandle, HWND_NOTOPMOST, POSLeft, POSRight, POSwidth, POSheight, SWP_NOMOVE)
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- " & "APP_Common.CheckFocus() --- " & ex.Message)
        End Try

    End Sub
End Class
