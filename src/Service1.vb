Public Class Service1

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Deletes this year's log first, so each start writes a fresh file.
        logsil()
        logyaz("Program açıldı")
        ' The form runs on a thread of its own with a message loop, so its window, buttons and
        ' timers work; the thread ends with the service.
        Dim ekran As New Threading.Thread(Sub() Application.Run(New Form1()))
        ekran.IsBackground = True
        ekran.SetApartmentState(Threading.ApartmentState.STA)
        ekran.Start()

    End Sub

    Protected Overrides Sub OnStop()
        logyaz("Program Kapandı")
    End Sub

End Class
