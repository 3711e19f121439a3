''' <summary>
''' The Help > About window: the program's title, version and copyright from the assembly. A
''' click anywhere closes it.
''' </summary>
Public NotInheritable Class SplashScreen1

    Private Sub SplashScreen1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ApplicationTitle.Text = My.Application.Info.Title
        Version.Text = "Version " & My.Application.Info.Version.ToString
        Copyright.Text = My.Application.Info.Copyright
    End Sub

    Private Sub SplashScreen1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, ApplicationTitle.Click, Version.Click, Copyright.Click
        Me.Close()
    End Sub

End Class
