<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Service1
    Inherits System.ServiceProcess.ServiceBase

    'Service bileşeni tarafından geçersiz kılınan Dispose, bileşen liste temizleme.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' İşlemin ana giriş noktası
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Bileşen Tasarımcısı için gereklidir.
    Private components As System.ComponentModel.IContainer

    ' NOT: Aşağıdaki yordam Bileşen Tasarımcısı için gereklidir.
    ' Değiştirmek için Bileşen Tasarımcısını kullanabilirsiniz.  
    ' Kod düzenleyicisini kullanarak değiştirmeyiniz.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'Service1
        '
        Me.ServiceName = "DRARANORYEDEK"

    End Sub

End Class
