' Shows live scale weights in a small borderless-style window placed over a separate POS window,
' whose handle and placement data are held outside this class. On load it adds a weight label and,
' unless NTEP features are disabled, a capacity label. `SetPoints` reads the POS window's Win32
' placement and computes a left and a right anchor. `Shown` docks the form at the left anchor, and
' every mouse entry flips it to the other anchor. `UpdateWeight` may be called from any thread and
' hands label updates to the UI thread through the delegates below.
Imports System.Runtime.InteropServices


Public Class frmScaleDisplay

#Region "Declarations"
    ''' <summary>
    ''' These delegates match the show, hide and update helpers so that `BeginInvoke` can run them
    ''' on the form's UI thread when a caller is on another thread.
    ''' </summary>
    Private Delegate Sub HideFormWindow(ByRef form As Windows.Forms.Form)
    Private Delegate Sub ShowFormWindow(ByRef form As Windows.Forms.Form)
    Private Delegate Sub updateWeightLabel(ByRef PassedLabel As Label, ByVal weight As String, ByVal uom As String)
#End Region

    ''' <summary>
    ''' The flag is stored before any event runs, so the mouse-enter handlers see it from the first
    ''' hover.
    ''' </summary>
    Public Sub New(ByVal _KeepPosInFocus As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' KeepPosInFocus determines if the POS remains in focus
        KeepPosInFocus = _KeepPosInFocus

    End Sub

#Region "Form"
    Private Sub frmScaleDisplay_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            'loads only one label for one scale
            For c = 1 To 1
                ' With the loop running only for c = 1, this creates "lblWeight1" at (1,10). That
                ' name is the key `UpdateWeight` builds from scale number 1.
                Dim Wt As New Label
                Wt.Name = "lblWeight" & c.ToString
                Wt.Height = 26
                Wt.Width = 80
                Wt.BorderStyle = BorderStyle.None
                Wt.BackColor = Color.Black
                Wt.ForeColor = Color.Lime
                Wt.TextAlign = ContentAlignment.TopCenter
                Wt.AutoSize = True
                Wt.Font = New Font("Microsoft Sans Serif", 14, FontStyle.Bold)
                ' Click selects this label by highlighting it. Mouse entry makes the whole display
                ' jump to the other side of the POS window.
                AddHandler Wt.Click, AddressOf lblWeight_Click
                AddHandler Wt.MouseEnter, AddressOf lblWeight_MouseEnter
                If c = 1 Then
                    Wt.Location = New Point(1, 10)
                Else
                    If c Mod 3 = 1 Then
                        For Each ctrl As Windows.Forms.Control In Me.Controls
                            If ctrl.Name = "lblWeight" & (c - 3).ToString Then
                                Wt.Location = New Point(ctrl.Right + 5, ctrl.Top)
                            End If
                        Next
                    Else
                        For Each ctrl As Windows.Forms.Control In Me.Controls
                            If ctrl.Name = "lblWeight" & (c - 1).ToString Then
                                Wt.Location = New Point(ctrl.Left, ctrl.Bottom + 15)
                            End If
                        Next
                    End If
                End If
                Me.Controls.Add(Wt)
            Next

            ' If NTEP features are enabled, adds "CoC# 11-044" on the title
            If Not CBool(APP_Config.getAppSetting("DisableNTEPFeatures")) Then

                Me.Text = "Scale - CoC# 11-044"

                ' Adds a label with the scale specification
                Dim lblScaleCapacity As New Label
                lblScaleCapacity.Name = "lblScaleCapacity"
                lblScaleCapacity.Height = 10
                lblScaleCapacity.Width = 80
                lblScaleCapacity.BorderStyle = BorderStyle.None
                lblScaleCapacity.BackColor = Color.Black
                lblScaleCapacity.ForeColor = Color.Lime
                lblScaleCapacity.TextAlign = ContentAlignment.TopCenter
                lblScaleCapacity.AutoSize = True
                lblScaleCapacity.Font = New Font("Microsoft Sans Serif", 7, FontStyle.Regular)
                ' {1} is used twice, so the unit follows both numbers. For example, capacity 30,
                ' unit lb and accuracy 0.01 give "Capacity: 30 lb x 0.01 lb".
                lblScaleCapacity.Text = String.Format("Capacity: {0} {1} x {2} {1}", APP_Config.getAppSetting("ScaleCapacity"), APP_Config.getAppSetting("ScaleUOM"), APP_Config.getAppSetting("ScaleAccuracy"))
                lblScaleCapacity.Location = New Point(1, 40)

                ' The capacity label also triggers the side switch on hover. It gets no click
                ' handler, so it can never be given the selected colour.
                AddHandler lblScaleCapacity.MouseEnter, AddressOf lblWeight_MouseEnter

                Me.Controls.Add(lblScaleCapacity)

            End If 'DisableNTEPFeatures

        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.Load() --- " & ex.Message)
        End Try


    End Sub

    Sub ClearSelectedScale()
        ' Every `Label` on the form is reset to black, including the capacity label.
        For Each ctrl As Windows.Forms.Control In Me.Controls
            If TypeOf (ctrl) Is Label Then
                ctrl.BackColor = Color.Black
            End If
        Next
    End Sub

    Private Sub lblWeight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Every label is reset first so that only one label is highlighted at a time.
        For Each ctrl As Windows.Forms.Control In Me.Controls
            If TypeOf (ctrl) Is Label Then
                ctrl.BackColor = Color.Black
            End If
        Next
        Dim lbl As Label = sender
        lbl.BackColor = SelectedColor
    End Sub

    Private Sub ScaleDisplay_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            ' push the initial point
            SetPoints()

            ' positions the scale Display right below POS Title Bar
            Me.Location = leftLocation

            ' left oriented
            atLeft = True
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.Shown() --- " & ex.Message)
        End Try
    End Sub
#End Region


#Region "Events"

    Private Sub lblWeight_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The anchors are refreshed before switching, so a POS window moved since the last
            ' hover is followed.
            SetPoints()
            SwitchSides()
            If KeepPosInFocus Then CheckFocus()
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.lblWeight.MouseEnter() --- " & ex.Message)
        End Try
    End Sub

    Private Sub frmScaleDisplay_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        Try
            SetPoints()
            SwitchSides()
            If KeepPosInFocus Then CheckFocus()

        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.MouseEnter() --- " & ex.Message)
        End Try
    End Sub


#End Region

#Region "Functions/Modules"

    Public Sub ShowWindow()
        ' `BeginInvoke` is asynchronous, so the form may not be visible yet when `ShowWindow`
        ' returns on a background thread.
        If Me.InvokeRequired Then
            Dim d As New ShowFormWindow(AddressOf showThisWindow)
            Me.BeginInvoke(d, New Object() {Me})
        Else
            showThisWindow(Me)
        End If
    End Sub
    'Declaration required to show the window.
    Private Sub showThisWindow(ByRef form As Windows.Forms.Form)
        ' Visibility is only set when it actually changes, so repeated calls are harmless.
        If form.Visible = False Then
            form.Visible = True
        End If
    End Sub
    Public Sub HideWindow()
        ' Hide the window
        If Me.InvokeRequired Then
            Dim d As New HideFormWindow(AddressOf hideThisWindow)
            Me.BeginInvoke(d, New Object() {Me})
        Else
            hideThisWindow(Me)
        End If
    End Sub
    'Declaration required to hide the window.
    Private Sub hideThisWindow(ByRef form As Windows.Forms.Form)
        If form.Visible Then
            form.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' `ScaleNumber` is only read. A number with no matching "lblWeight" label, such as 2 here,
    ''' makes the call do nothing.
    ''' </summary>
    Public Sub UpdateWeight(ByRef ScaleNumber As Integer, weight As String, uom As String)
        Dim WtLbl As Label = Nothing
        For Each ctrl As Windows.Forms.Control In Me.Controls
            If TypeOf (ctrl) Is Label AndAlso ctrl.Name = "lblWeight" & ScaleNumber.ToString Then
                WtLbl = ctrl
                Exit For
            End If
        Next

        If WtLbl IsNot Nothing Then
            ' The update is posted through the form's `BeginInvoke`, so the call returns before
            ' the label changes.
            If WtLbl.InvokeRequired Then
                Dim d As New updateWeightLabel(AddressOf updateWTlbl)
                Me.BeginInvoke(d, New Object() {WtLbl, weight, uom})
            Else
                updateWTlbl(WtLbl, weight, uom)
            End If
        End If

    End Sub

    Private Sub updateWTlbl(ByRef PassedLabel As Label, ByVal weight As String, ByVal uom As String)
        Try
            ' Text that isn't numeric, such as a status message from the scale, is shown as given,
            ' with no unit.
            If Not IsNumeric(weight) Then
                If Not PassedLabel.Text.Equals(weight) Then
                    PassedLabel.Text = weight
                End If
            Else
                ' The weight is scaled by 100, rounded, floored and divided back, which gives two
                ' decimals. For example, "12.3456" and " LB " give 1234.56 → 1235 → 12.35 → "12.35
                ' lb". Trailing zeros are dropped, so "12.30" shows as "12.3 lb".
                Dim NewText As String = Math.Round((Math.Floor(Math.Round(CDbl(weight) * 100, 0)) / 100), 2) & " " & uom.ToLower.Trim
                ' Assigning only when the text differs avoids repainting the label on every
                ' identical reading.
                If Not PassedLabel.Text.Equals(NewText) Then
                    PassedLabel.Text = NewText
                End If
            End If
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.updateWTlbl() --- " & ex.Message)
        End Try


    End Sub

#End Region

#Region "Private Functions"

    Private Sub SetPoints()
        Try
            ' Win32 requires the `WINDOWPLACEMENT` length field to be filled in before
            ' `GetWindowPlacement` will report the placement.
            POSplacement.Length = Marshal.SizeOf(POSplacement)
            GetWindowPlacement(POShandle, POSplacement)

            ' In Win32 a `showCmd` of 1 is the normal (restored) state. Only in that state is the
            ' POS window's restored rectangle used for the anchors.
            If POSplacement.showCmd = 1 Then

                POSTop = POSplacement.rcNormalPosition.Top
                POSLeft = POSplacement.rcNormalPosition.Left
                POSRight = POSplacement.rcNormalPosition.Right

                POSwidth = POSplacement.rcNormalPosition.Right - POSplacement.rcNormalPosition.Left
                POSheight = POSplacement.rcNormalPosition.Bottom - POSplacement.rcNormalPosition.Top

                POSshwcmd = POSplacement.showCmd

                leftLocation = New Point(POSLeft + 10, POSTop + 10)
                ' The right anchor depends on this form's current width. Auto-sized labels that
                ' grow the form therefore shift it only on the next `SetPoints`.
                rightLocation = New Point(POSRight - Me.Width - 10, POSTop + 10)

            Else

                POSTop = 0
                POSLeft = 0
                ' For any other state, such as maximised, the anchors fall back to the primary
                ' screen's working area.
                POSRight = Screen.PrimaryScreen.WorkingArea.Width

                POSwidth = Screen.PrimaryScreen.WorkingArea.Width
                POSheight = Screen.PrimaryScreen.WorkingArea.Height

                POSshwcmd = POSplacement.showCmd

                leftLocation = New Point(10, 10)
                rightLocation = New Point(Screen.PrimaryScreen.WorkingArea.Width - Me.Width - 10, 10)
            End If
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.SetPoints() --- " & ex.Message)
        End Try
    End Sub

    Private Sub CheckPosition()
        Try
            GetWindowPlacement(POShandle, POSplacement)

            If Not (POSTop = POSplacement.rcNormalPosition.Top) Or Not (POSLeft = POSplacement.rcNormalPosition.Left) Or Not (POSRight = POSplacement.rcNormalPosition.Right) Or Not (POSshwcmd = POSplacement.showCmd) Then
                SetPoints()

                If atLeft Then
                    Me.Location = leftLocation
                Else
                    Me.Location = rightLocation
                End If

            End If

            If KeepPosInFocus Then CheckFocus()

        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.CheckPosition() --- " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each call moves the form to the opposite anchor and records the new side, so repeated hovers
    ''' alternate left, right, left.
    ''' </summary>
    Sub SwitchSides()
        Try
            If atLeft Then
                Me.Location = rightLocation
                atLeft = False
            Else
                Me.Location = leftLocation
                atLeft = True
            End If
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- frmScaleDisplay.SwitchSides() --- " & ex.Message)
        End Try
    End Sub

    Sub CheckFocus()
        Try
            ' The POS window's z-order is changed only when this form has become the foreground
            ' window. Because `SWP_NOMOVE` is passed, the POS window's position is not changed.
            If GetForegroundWindow() = Me.Handle Then
                SetWindowPos(POShandle, HWND_NOTOPMOST, POSLeft, POSRight, POSwidth, POSheight, SWP_NOMOVE)
            End If
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString() & " --- APP_Common.CheckFocus() --- " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Variables"

    Private leftLocation As Point   ' POS Title Location
    Private rightLocation As Point  ' POS width minus scale width

    ''' <summary>
    ''' `atLeft` records which anchor the form sits on. It is set by `Shown` and toggled by
    ''' `SwitchSides`.
    ''' </summary>
    Dim atLeft As Boolean
    Dim KeepPosInFocus As Boolean

    ''' <summary>
    ''' `SelectedColor` is the background colour given to a clicked weight label.
    ''' </summary>
    Private SelectedColor = Color.DarkGray

#End Region

End Class
