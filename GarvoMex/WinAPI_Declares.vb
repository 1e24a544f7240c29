''' <summary>
''' The window calls the add-on makes, written in Windows Forms terms: the POS window is a form of
''' this same process, so no system library is needed.
''' </summary>
Public Module WinAPI_Declares

    Public ReadOnly HWND_NOTOPMOST As New IntPtr(-2)
    Public Const SWP_NOMOVE As Integer = &H2

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure WINDOWPLACEMENT
        Public Length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As RECT
        Public ptMaxPosition As RECT
        Public rcNormalPosition As RECT
    End Structure

    ''' <summary>
    ''' The handle of the active form of this process; with none active (no window manager marks
    ''' one, as under Xvfb) the first visible top-level form, the POS window; zero when none shows.
    ''' </summary>
    Public Function GetForegroundWindow() As IntPtr
        Dim active As Form = If(Form.ActiveForm, Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.TopLevel))
        If active Is Nothing Then Return IntPtr.Zero
        Return active.Handle
    End Function

    ''' <summary>
    ''' Fills the placement of the form with this handle: its bounds and show state (1 normal, 2
    ''' minimized, 3 maximized). False when no such form exists.
    ''' </summary>
    Public Function GetWindowPlacement(ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
        Dim frm As Form = TryCast(Control.FromHandle(hWnd), Form)
        If frm Is Nothing Then Return False
        Dim bounds As Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
        lpwndpl.rcNormalPosition.Left = bounds.Left
        lpwndpl.rcNormalPosition.Top = bounds.Top
        lpwndpl.rcNormalPosition.Right = bounds.Right
        lpwndpl.rcNormalPosition.Bottom = bounds.Bottom
        Select Case frm.WindowState
            Case FormWindowState.Minimized
                lpwndpl.showCmd = 2
            Case FormWindowState.Maximized
                lpwndpl.showCmd = 3
            Case Else
                lpwndpl.showCmd = 1
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Sets the form's TopMost from hWndInsertAfter (HWND_NOTOPMOST drops it, any other value sets
    ''' it) and its bounds, keeping its location when uFlags holds SWP_NOMOVE.
    ''' </summary>
    Public Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
        Dim frm As Form = TryCast(Control.FromHandle(hWnd), Form)
        If frm Is Nothing Then Return False
        frm.TopMost = (hWndInsertAfter <> HWND_NOTOPMOST)
        If (uFlags And SWP_NOMOVE) = 0 Then frm.Location = New Point(X, Y)
        frm.Size = New Size(cx, cy)
        Return True
    End Function

End Module
