''' <summary>
''' Installs the service; the constructor runs the designer's InitializeComponent, and the two
''' AfterInstall handlers run no code after installation.
''' </summary>
Public Class ProjectInstaller

    Public Sub New()
        MyBase.New()

        'Bu çağrı tasarımcı tarafından gereklidir.
        InitializeComponent()

    End Sub

    Private Sub ServiceInstaller1_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceInstaller1.AfterInstall

    End Sub

    Private Sub ServiceProcessInstaller1_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceProcessInstaller1.AfterInstall

    End Sub
End Class
