''' <summary>
''' Keeps processing window messages once shown, until the shared stopThread flag becomes True, then
''' closes.
''' </summary>
Public Class frmProgress

    Private Sub frmProgress_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown

        While Not stopThread
            Application.DoEvents()
        End While

        Me.Close()

    End Sub

End Class
