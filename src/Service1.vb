Public Class Service1

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Deletes this year's log first, so each start writes a fresh file.
        logsil()
        logyaz("Program açıldı")
        Dim referansForm As New Form1()
        referansForm.Show()

    End Sub

    Protected Overrides Sub OnStop()
        logyaz("Program Kapandı")
    End Sub

End Class
