' Backs up records on a schedule. A System.Timers timer calls oku every ten seconds, and when the
' current HH:mm equals one of five times in bilgi.rst, guncellemeyap connects to MySQL and FTP,
' selects rows of 1_scan from the saved date onward and builds a .rst file name from each. gonder
' uploads those files one at a time. sqlziplegonder then stops the database service, zips the sql
' folder with 7-Zip, uploads the archive and the year's log, restarts the service and, through
' tarihgir, moves the saved date on. Settings are read through the shared strdata buffer, and
' ftpbitti, set by the FTP Uploaded event, marks the end of each upload.
Imports EnterpriseDT.Net.Ftp
Imports SevenZip
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Timers
Public Class Form1

    ''' <summary>
    ''' Cleared before each upload and set from the Uploaded or Downloaded event's Succeeded; the
    ''' wait loops in gonder and sqlziplegonder spin until it is True.
    ''' </summary>
    Dim ftpbitti As Boolean
    Dim localyer, sqlyer, sqllocal As String
    ''' <summary>
    ''' Set by STOP and cleared at the start of each run; gonder checks it only between files, so a
    ''' file being sent finishes first.
    ''' </summary>
    Dim bitir As Boolean
    Dim zipbitti As Boolean
    Dim list As New List(Of String)
    ''' <summary>
    ''' Start time of the latest run; oku compares its minute with the current one, and tarihgir
    ''' saves the day after it.
    ''' </summary>
    Dim guncellemeyebasladaigitarih As Date
    ''' <summary>
    ''' Remote folder under which every upload goes; ftpbaglan fills it from the altklasor key, so
    ''' it holds a value only after a connect attempt.
    ''' </summary>
    Public altklasor As String = ""
    Friend WithEvents Ftp1 As New EnterpriseDT.Net.Ftp.FTPConnection
    Public str1, str2 As String
    Public readwrtie As Integer
    ''' <summary>
    ''' Shared buffer for every GetPrivateProfileString call. Each call overwrites it, so its text
    ''' is copied out with ToString before the next read. The calls pass 100 as its size, so a value
    ''' longer than 99 characters is cut.
    ''' </summary>
    Public strdata As StringBuilder = New StringBuilder(255)
    <DllImportAttribute("Kernel32", EntryPoint:="WritePrivateProfileString", SetLastError:=True, _
       CharSet:=CharSet.Auto, ExactSpelling:=False, _
       CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function WritePrivateProfileString(ByVal IpApplication As String, _
       ByVal Ipkeyname As String, _
       ByVal IpString As String, _
       ByVal IpFileName As String) As Integer
    End Function
    <DllImport("Kernel32", EntryPoint:="GetPrivateProfileString", SetLastError:=True, _
        CharSet:=CharSet.Auto, ExactSpelling:=False, _
        CallingConvention:=CallingConvention.StdCall)> _
     Private Shared Function GetPrivateProfileString(ByVal IpApplicationName As String, _
       ByVal IpKeyName As String, ByVal IpDefault As String, _
       ByVal IPReturnedString As System.Text.StringBuilder, _
       ByVal nsize As Integer, ByVal IpFileName As String) As Integer
    End Function

  
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        
    End Sub
    ''' <summary>
    ''' Drives the schedule; Form1_Load sets it up, and guncellemeyap stops it for the length of
    ''' each run.
    ''' </summary>
    Private MyTimer As New System.Timers.Timer


    Sub oku()
        Dim a1, a2, a3, a4, a5 As String
        ' A run that began in this minute is not started again by a later tick of the same minute.
        If Format(guncellemeyebasladaigitarih, "yyyyMMddHHmm") = Format(Now, "yyyyMMddHHmm") Then Exit Sub
        ' Each slot is compared as text with the current time as HH:mm, so a slot must use a
        ' two-digit hour and minute, e.g. 09:05 rather than 9:5; a missing key reads as empty and
        ' never matches.
        GetPrivateProfileString("zaman", "saat1", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        a1 = strdata.ToString()

        GetPrivateProfileString("zaman", "saat2", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        a2 = strdata.ToString()


        GetPrivateProfileString("zaman", "saat3", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        a3 = strdata.ToString()


        GetPrivateProfileString("zaman", "saat4", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        a4 = strdata.ToString()


        GetPrivateProfileString("zaman", "saat5", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        a5 = strdata.ToString()
        If a1 = Format(Hour(TimeOfDay), "00") + ":" + Format(Minute(TimeOfDay), "00") Then
            guncellemeyap()
        End If
        If a2 = Format(Hour(TimeOfDay), "00") + ":" + Format(Minute(TimeOfDay), "00") Then
            guncellemeyap()
        End If
        If a3 = Format(Hour(TimeOfDay), "00") + ":" + Format(Minute(TimeOfDay), "00") Then
            guncellemeyap()
        End If
        If a4 = Format(Hour(TimeOfDay), "00") + ":" + Format(Minute(TimeOfDay), "00") Then
            guncellemeyap()
        End If
        If a5 = Format(Hour(TimeOfDay), "00") + ":" + Format(Minute(TimeOfDay), "00") Then
            guncellemeyap()
        End If
    End Sub
    ''' <summary>
    ''' Closes any open session first, so every call makes a fresh connection. It returns True only
    ''' when Connect does not throw and IsConnected is then True, and it sets Label1 and writes to
    ''' the log either way.
    ''' </summary>
    Function ftpbaglan() As Boolean
        Ftp1.Close()
        Dim ip, kull, pass As String
        Ftp1.ConnectMode = FTPConnectMode.PASV
        Ftp1.TransferType = FTPTransferType.BINARY

        GetPrivateProfileString("ftp", "ip", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        ip = strdata.ToString()

        GetPrivateProfileString("ftp", "user", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        kull = strdata.ToString()

        GetPrivateProfileString("ftp", "pass", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        pass = strdata.ToString()

        ' Reading altklasor here is what sets the remote folder used by gonder and sqlziplegonder.
        GetPrivateProfileString("ftp", "altklasor", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        altklasor = strdata.ToString()

        Ftp1.ServerAddress = ip
        Ftp1.ServerPort = 55700
        Ftp1.UserName = "YOUR_FTP_USER"
        Ftp1.Password = "YOUR_FTP_PASSWORD"
        ftptimer.Enabled = True
        Try
            Ftp1.Connect()
        Catch
            Label1.Text = "FTP BAĞLI DEĞİL"
            ftpbaglan = False
            logyaz("FTP BAĞLANMADI")
            Exit Function
            
        End Try

        If Ftp1.IsConnected Then
            Label1.Text = "FTP BAĞLANDI"
            ftpbaglan = True
            ftptimer.Enabled = False
            logyaz("FTP BAĞLANDI")
        Else
            Label1.Text = "FTP BAĞLI DEĞİL"
            ftpbaglan = False
            logyaz("FTP BAĞLANMADI")
        End If

    End Function

    Private Sub ftptimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ftptimer.Tick
        ftptimer.Enabled = False

    End Sub

    Private Sub Ftp1_BytesTransferred(ByVal sender As Object, ByVal e As EnterpriseDT.Net.Ftp.BytesTransferredEventArgs) Handles Ftp1.BytesTransferred
        ' Pumps messages while a transfer runs, so the form and its STOP button keep responding.
        Application.DoEvents()
    End Sub

    Private Sub Ftp1_Uploaded(ByVal sender As Object, ByVal e As EnterpriseDT.Net.Ftp.FTPFileTransferEventArgs) Handles Ftp1.Uploaded
        Application.DoEvents()
        ftpbitti = e.Succeeded
    End Sub

    Private Sub Ftp1_Downloaded(ByVal sender As Object, ByVal e As EnterpriseDT.Net.Ftp.FTPFileTransferEventArgs) Handles Ftp1.Downloaded
        Application.DoEvents()
        ftpbitti = e.Succeeded
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        guncellemeyap()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        bitir = True


    End Sub
    Sub guncellemeyap()
        ' Stopping MyTimer keeps ticks during the run from starting a second run, and oku skips
        ' the rest of the minute. MyTimer is started again in this Sub once the run has ended.
        MyTimer.Stop()
        bitir = False
        guncellemeyebasladaigitarih = Now
        ' Each early exit restarts MyTimer itself, because the normal restart is at the end of the
        ' Sub.
        If (mysqlbaglan() = False) Then
            logyaz("Mysql Bağlanmadı")
            MyTimer.Start()
            Exit Sub
        End If
        logyaz("Mysql Bağlandı")
        If (ftpbaglan() = False) Then
            MyTimer.Start()
            Exit Sub
        End If

        Dim say As Long
        Dim tarih As Date
        GetPrivateProfileString("ftp", "local", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        localyer = strdata.ToString()

        GetPrivateProfileString("ftp", "sql", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        sqlyer = strdata.ToString()

        GetPrivateProfileString("ftp", "sqllocal", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        sqllocal = strdata.ToString()



        GetPrivateProfileString("ftp", "tarih", "", strdata, 100, ApplicationPath() + "\bilgi.rst")
        ' tarihgir writes tarih as "dd.MM.yyyy". An empty tarih, before the first full run, leaves
        ' tarih at its default, so every record is selected.
        Date.TryParseExact(strdata.ToString(), "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, tarih)
        ' say is the value the guntar column is compared against; tarihsayi derives it from the
        ' year and the zero-padded month and day.
        say = tarihsayi(tarih.Year, Format(tarih.Month, "00"), Format(tarih.Day, "00"))

        logyaz("Yedekleme Başlama")

        ' list is rebuilt on each run and holds bare file names; gonder joins each one to localyer
        ' on the local side and to altklasor on the remote side.
        list.Clear()
        Try
            com = New MySqlCommand("select * from 1_scan where guntar>=@guntar", cn)
            com.Parameters.AddWithValue("@guntar", CStr(say))
            rs = com.ExecuteReader()

            While rs.Read
                ' Each name is kayitno, did, yer and tip joined by underscores and ending in
                ' _1.rst; e.g. the values 12, 3, A and B give 12_3_A_B_1.rst.
                list.Add(rs.Item("kayitno") & "_" & rs.Item("did") & "_" & rs.Item("yer") & "_" & rs.Item("tip") & "_" & "1" & ".rst")
            End While
            rs.Close()
            gonder()


        Catch
            ' A query error skips gonder, so neither the archive step nor tarihgir runs, and the
            ' saved date stays where it was.
            logyaz("Yedekleme hata  " & Err.Number & " - " & Err.Description)
        End Try
        MyTimer.Start()

    End Sub
    ''' <summary>
    ''' Uploads the files in list in order. A file whose upload throws is logged and skipped, and
    ''' the archive step runs only when the loop reaches its end, not after STOP.
    ''' </summary>
    Sub gonder()
        logyaz(list.Count)
        For i As Integer = 0 To list.Count - 1
            ' STOP (Button2) ends the run before the next file, as the other early exits do.
            If bitir Then
                logyaz("Yedekleme Durduruldu")
                Exit Sub
            End If
            Try
                ftpbitti = False
                Ftp1.UploadFile(localyer + "\" + list.Item(i), "\" + altklasor + "\" + list.Item(i))
                Application.DoEvents()

            Catch
                logyaz(i + 1 & "--" & list.Item(i) & "  " & Err.Number & " - " & Err.Description)
                Continue For
            End Try


            ' This waits, pumping messages, until Ftp1_Uploaded sets ftpbitti for this upload.
            Do While Not ftpbitti
                Application.DoEvents()
            Loop
            logyaz(i + 1 & "--" & list.Item(i) & " Tamam")


        Next
        ' Reached once every file has been tried, including any that failed.
        sqlziplegonder()
        logyaz("Yedekleme Bitiş")


    End Sub
    Sub sqlziplegonder()

        Dim bugun As Date = Now
       
        ' The archive is named after the current day in dd.MM.yyyy form, the same form as tarih,
        ' so a second run on the same day uses the same archive name.
        Dim sonisim As String = Format(bugun.Day, "00") & "." & Format(bugun.Month, "00") & "." & bugun.Year

        ' StartStop(False) stops the service, so the folder is zipped while it is stopped. Every exit
        ' after this point calls StartStop once more to start it again.
        StartStop(False)
        logyaz("Zip Başladı")
        ' 7z.dll is loaded from the program's startup folder, and the library path is set before
        ' the compressor is created.
        SevenZipBase.SetLibraryPath(Application.StartupPath + "\7z.dll")
        Dim zips As New SevenZipCompressor
        With zips

            .ArchiveFormat = OutArchiveFormat.SevenZip

            .CompressionMethod = CompressionMethod.Lzma

            .CompressionMode = CompressionMode.Create

            .CompressionLevel = CompressionLevel.Normal

        End With

        Try
            zips.CompressDirectory(sqlyer, sqllocal + "\" + sonisim + ".zip")
        Catch
            logyaz("Zip hata  " & Err.Number & " - " & Err.Description)
            StartStop()
            Exit Sub
        End Try
        logyaz("Zip Bitti")
        ' ftpbaglan closes and reopens the session before the archive upload. If that fails, the
        ' service is restarted and tarih is left unchanged.
        If ftpbaglan() = False Then
            StartStop()
            Exit Sub
        End If

        logyaz("Sql Basladı")
        Try
            logyaz(sqllocal + "\" + sonisim + ".zip")
            ftpbitti = False
            Ftp1.UploadFile(sqllocal + "\" + sonisim + ".zip", "\" + altklasor + "\" + "sql\" + sonisim + ".zip")
            Application.DoEvents()
        Catch
            logyaz("Sql hata  " & Err.Number & " - " & Err.Description)
            StartStop()
            Exit Sub
        End Try
        Do While Not ftpbitti
            Application.DoEvents()
        Loop
        logyaz("Sql Gönderme Bitti")


        Try
            ftpbitti = False
            ' The log file is named for the current year followed by -log.txt. A failure here is
            ' only logged, so the run still restarts the service and moves tarih.
            Ftp1.UploadFile(ApplicationPath() & "\" & Now.Year & "-" & "log.txt", "\" & altklasor & "\log\" & Now.Year & "-" & "log.txt")
            Application.DoEvents()
            Do While Not ftpbitti
                Application.DoEvents()
            Loop
        Catch
            logyaz("Logo Gonderme hata  " & Err.Number & " - " & Err.Description)
        End Try

        StartStop()


        ' tarihgir runs only on this path, so any earlier exit makes the next run select the same
        ' records again.
        tarihgir()

    End Sub
    ''' <summary>
    ''' baslat True starts the service; False stops it and waits until it has stopped. Errors are
    ''' logged.
    ''' </summary>
    Sub StartStop(Optional ByVal baslat As Boolean = True)
        Try
            ' The service name is fixed here. An error from Start or Stop, such as an unknown
            ' service, is caught and logged below.
            Dim ser As New ServiceController("wampmysqld")
            If baslat Then
                logyaz("Sql Servis Start")
                ser.Start()
            Else
                logyaz("Sql Servis Stop")
                ser.Stop()
                ' Waiting for Stopped means the zip in sqlziplegonder begins only after the
                ' service has stopped; Start returns without waiting for Running.
                ser.WaitForStatus(ServiceControllerStatus.Stopped)
            End If
        Catch
            logyaz("Sql Servis hata  " & Err.Number & " - " & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the day after the run began, not today, as dd.MM.yyyy. DateAdd rolls over month ends,
    ''' so a run begun on day 31 of a 31-day month saves day 1 of the next month.
    ''' </summary>
    Sub tarihgir()

        Dim bugun As Date = DateAdd("d", 1, guncellemeyebasladaigitarih)
        Dim sonisim As String = Format(bugun.Day, "00") & "." & Format(bugun.Month, "00") & "." & bugun.Year
        WritePrivateProfileString("ftp", "tarih", sonisim, ApplicationPath() + "\bilgi.rst")
    End Sub


    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler MyTimer.Elapsed, AddressOf OnTimedEvent
       
        MyTimer.SynchronizingObject = Me
        ' 10000 ms gives about six ticks per minute, which is why oku needs its same-minute guard.
        MyTimer.Interval = 10000
        MyTimer.Enabled = True
        ' Tests both connections once at load; the results are only logged, and a failure does not
        ' stop the timer.
        baglantitesti()
    End Sub
    ''' <summary>
    ''' MyTimer's SynchronizingObject is the form, so this handler runs on the UI thread, as
    ''' BAŞLA does.
    ''' </summary>
    Private Sub OnTimedEvent(ByVal source As Object, ByVal e As      _
      System.Timers.ElapsedEventArgs)
       
      
        oku()
    End Sub
    Sub baglantitesti()
        If (mysqlbaglan() = False) Then
            logyaz("Mysql Testi Bağlanmadı")
        Else
            logyaz("Mysql Testi Bağlandı")
        End If


        If ftpbaglan() Then
            logyaz("Ftp Testi Bağlandı")
            ' Closes the test session so that no connection stays open until the first run.
            Ftp1.Close()

        Else
            logyaz("Ftp Testi Bağlanmadı")
        End If

    End Sub

   
    
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Installs this program as a service through its ProjectInstaller, as installutil does.
        Dim kurulum As New ProjectInstaller
        ' assemblypath points the installer at this executable's location.
        kurulum.Context = New InstallContext(Nothing, {"/assemblypath=" & GetType(Form1).Assembly.Location})
        Dim durum As New Hashtable
        ' Install and Commit share durum, which carries the saved install state from one call to
        ' the other.
        kurulum.Install(durum)
        kurulum.Commit(durum)
    End Sub
End Class
