''' <summary>
''' Placing the add-on's windows over the POS window, and the dimming overlay shown over it while
''' the add-on waits (setup screen, "Place weight on the scale").
''' </summary>
Public Module APP_Display

    Public Class Display

        ''' <summary>
        ''' The bounds of the window with this handle, or the primary screen's working area when the
        ''' handle is no window of this process.
        ''' </summary>
        Private Shared Function WindowBounds(ByVal hwnd As IntPtr) As Rectangle
            Dim placement As New WINDOWPLACEMENT
            If hwnd <> IntPtr.Zero AndAlso GetWindowPlacement(hwnd, placement) AndAlso placement.showCmd = 1 Then
                With placement.rcNormalPosition
                    Return Rectangle.FromLTRB(.Left, .Top, .Right, .Bottom)
                End With
            End If
            Return Screen.PrimaryScreen.WorkingArea
        End Function

        ''' <summary>
        ''' Places frm over the centre of the window hwnd; call it before Show or ShowDialog.
        ''' </summary>
        Public Shared Sub CenterByHWND(ByVal hwnd As IntPtr, ByVal frm As Form, ByVal x As Boolean, ByVal y As Integer)
            Dim bounds As Rectangle = WindowBounds(hwnd)
            frm.StartPosition = FormStartPosition.Manual
            frm.Location = New Point(bounds.Left + (bounds.Width - frm.Width) \ 2, bounds.Top + (bounds.Height - frm.Height) \ 2)
        End Sub

        Public Class Blackout
            Private Shared ReadOnly Overlays As New Dictionary(Of IntPtr, OverlayForm)

            ''' <summary>
            ''' Dims the window hwnd with an overlay that shows the title, the info text and a Cancel
            ''' button. Returns the overlay's id.
            ''' </summary>
            Public Shared Function POSShow(ByVal hwnd As IntPtr, ByVal a As Integer, ByVal b As Integer, ByVal title As String, ByVal info As String) As IntPtr
                Dim overlay As New OverlayForm(title, info)
                overlay.Bounds = WindowBounds(hwnd)
                overlay.Show()
                Application.DoEvents()
                Overlays(overlay.Handle) = overlay
                Return overlay.Handle
            End Function

            ''' <summary>True once the overlay's Cancel was pressed.</summary>
            Public Shared Function CheckForCancel(ByVal id As IntPtr) As Boolean
                Return Overlays.ContainsKey(id) AndAlso Overlays(id).Cancelled
            End Function

            Public Shared Sub UpdateInfoTag(ByVal id As IntPtr, ByVal text As String)
                If Overlays.ContainsKey(id) Then Overlays(id).lblInfo.Text = text
            End Sub

            ''' <summary>Closes the overlay; an id that is no overlay is ignored.</summary>
            Public Shared Sub Dispose(ByVal id As IntPtr, ByVal hwnd As IntPtr)
                If Not Overlays.ContainsKey(id) Then Exit Sub
                Overlays(id).Close()
                Overlays(id).Dispose()
                Overlays.Remove(id)
            End Sub

            Private Class OverlayForm
                Inherits Form
                Friend ReadOnly lblInfo As New Label
                Friend Cancelled As Boolean

                Public Sub New(ByVal title As String, ByVal info As String)
                    FormBorderStyle = FormBorderStyle.None
                    StartPosition = FormStartPosition.Manual
                    ShowInTaskbar = False
                    BackColor = Color.Black
                    ForeColor = Color.White
                    Opacity = 0.8
                    Dim lblTitle As New Label With {.Text = title, .Dock = DockStyle.Top, .Height = 60, .TextAlign = ContentAlignment.BottomCenter, .Font = New Font("Microsoft Sans Serif", 18, FontStyle.Bold)}
                    lblInfo.Text = info
                    lblInfo.Dock = DockStyle.Top
                    lblInfo.Height = 60
                    lblInfo.TextAlign = ContentAlignment.MiddleCenter
                    lblInfo.Font = New Font("Microsoft Sans Serif", 12)
                    Dim btnCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Top, .Height = 40, .BackColor = Color.DimGray}
                    AddHandler btnCancel.Click, Sub() Cancelled = True
                    Controls.AddRange(New Control() {btnCancel, lblInfo, lblTitle})
                End Sub
            End Class
        End Class

    End Class

End Module
