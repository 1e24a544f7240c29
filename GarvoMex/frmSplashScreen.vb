''' <summary>
''' Shown while the settings button loads the config, the database and the licence.
''' </summary>
Public Class frmSplashScreen

    Private Sub frmSplashScreen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblVersion.Text = "Version " & GetAssemblyVersion()
    End Sub
End Class
