Public NotInheritable Class splashScreen

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set up the dialog text at runtime according to the application's assembly information.  

        ' Version
        Version.Text = System.String.Format("Version {0}", My.Application.Info.Version.ToString())

        ' Copyright
        Copyright.Text = My.Application.Info.Copyright

    End Sub
End Class
