' Converts dates between yyyymmdd strings and dd.mm.yyyy text, appends timestamped lines to a
' per-year log file beside the executable, and (re)opens the shared MySQL connection cn.
Imports MySql.Data.MySqlClient

Module Module1
    Public cn As MySqlConnection
    Public com As MySqlCommand
    Public rs As MySqlDataReader
    Function tarihsayi(yil, ay, gun)
        Dim ays, gunn
        ' Pads a one-character month or day with a single zero, so ay 3 becomes "03"; longer
        ' values pass through unchanged.
        If Len(ay) < 2 Then ays = "0" & ay Else ays = ay
        If Len(gun) < 2 Then gunn = "0" & gun Else gunn = gun
        tarihsayi = yil & ays & gunn
    End Function
    Function sayitarih(data)
        ' Reads the day from characters 7–8, the month from 5–6 and the year from 1–4, so input
        ' must follow the eight-character layout tarihsayi builds.
        sayitarih = Mid(data, 7, 2) & "." & Mid(data, 5, 2) & "." & Mid(data, 1, 4)
    End Function
    Sub logyaz(logtex)
        Try
            Dim txt As IO.StreamWriter = IO.File.AppendText(ApplicationPath() & "\" & Now.Year & "-log.txt")
            txt.WriteLine(Now & "  " & logtex)
            txt.Flush()
            txt.Close()
        Catch ex As Exception
        End Try
    End Sub
    Sub logsil()
        Try
            IO.File.Delete(ApplicationPath() & "\" & Now.Year & "-log.txt")
        Catch ex As Exception
        End Try
    End Sub
    Function mysqlbaglan() As Boolean
        Try
            ' On the first call cn is Nothing, so Close throws and the empty Catch absorbs it.
            cn.Close()
        Catch
        End Try
        cn = New MySqlConnection("server=localhost;user id=appuser;password=YOUR_PASSWORD;database=evrak;")
        Try
            cn.Open()
            mysqlbaglan = True
        Catch ex As Exception
            mysqlbaglan = False

        End Try
    End Function
    Public Function ApplicationPath() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function
End Module
