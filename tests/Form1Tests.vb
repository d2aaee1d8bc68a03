Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Xunit

''' <summary>
''' One Form1 for all tests, shown with a message loop on a thread of its own, as the service
''' shows it; tests act on it through Invoke. Touching a control from another thread throws, as
''' it does under a debugger.
''' </summary>
Public Class FormFixture
    Implements IDisposable

    ''' <summary>
    ''' Assigned on the UI thread; the constructor returns only after Shown fires, so tests never
    ''' see it unset.
    ''' </summary>
    Public Form As Form1

    Public Sub New()
        ' Makes cross-thread control access throw even without a debugger attached, so a test that
        ' skips Invoke fails instead of passing by luck.
        Control.CheckForIllegalCrossThreadCalls = True
        Dim shown As New ManualResetEvent(False)
        ' The form is created on this thread so its handle and message loop belong here, not to
        ' the xUnit thread.
        Dim ui As New Thread(Sub()
                                 Form = New Form1()
                                 AddHandler Form.Shown, Sub() shown.Set()
                                 Application.Run(Form)
                             End Sub)
        ' A background thread does not keep the test process alive if the form is never closed.
        ui.IsBackground = True
        ui.Start()
        ' Waiting for Shown guarantees the window handle exists before any test calls Invoke or
        ' BeginInvoke.
        shown.WaitOne()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Close must run on the UI thread; closing the main form also ends Application.Run, so the
        ' thread finishes.
        Form.Invoke(Sub() Form.Close())
    End Sub
End Class

''' <summary>
''' Needs the servers that run.sh starts: MariaDB with evrak, the FTP server with its root in
''' FTP_ROOT, and Xvfb.
''' </summary>
Public Class Form1Tests
    Implements IClassFixture(Of FormFixture)

    Private ReadOnly form As Form1
    Private ReadOnly programDir As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)
    Private ReadOnly logFile As String = Path.Combine(programDir, Now.Year & "-log.txt")
    ''' <summary>
    ''' Uploads land here because bilgi.rst sets altklasor=yedek under the FTP root.
    ''' </summary>
    Private ReadOnly yedek As String = Path.Combine(Environment.GetEnvironmentVariable("FTP_ROOT"), "yedek")
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "mitevio-test")
    Private ReadOnly bugun As String = Today.ToString("dd.MM.yyyy")
    Private ReadOnly yarin As String = Today.AddDays(1).ToString("dd.MM.yyyy")

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this resets shared state each time: fresh
    ''' work folders, an empty log, an empty 1_scan table and a default bilgi.rst.
    ''' </summary>
    Public Sub New(ByVal fixture As FormFixture)
        form = fixture.Form
        If Directory.Exists(work) Then Directory.Delete(work, True)
        For Each klasor As String In {"local", "sql", "sqllocal"}
            Directory.CreateDirectory(Path.Combine(work, klasor))
        Next
        ' Only files are deleted, so subfolders such as log and sql stay in place for uploads.
        For Each dosya As String In Directory.GetFiles(yedek, "*", SearchOption.AllDirectories)
            File.Delete(dosya)
        Next
        File.Delete(logFile)
        Sql("delete from 1_scan")
        Bilgi()
    End Sub

    Private Sub Bilgi(Optional ByVal ip As String = "127.0.0.1", Optional ByVal saat1 As String = "",
                      Optional ByVal tarih As String = Nothing, Optional ByVal dizin As String = Nothing)
        ' If replaces only Nothing, so passing tarih:="" writes an empty tarih= line instead of
        ' today's date; the final "" gives the file a trailing line feed.
        File.WriteAllText(Path.Combine(If(dizin, programDir), "bilgi.rst"), String.Join(vbLf,
            "[zaman]", "saat1=" & saat1, "saat2=", "saat3=", "saat4=", "saat5=",
            "[ftp]", "ip=" & ip, "altklasor=yedek", "local=" & Path.Combine(work, "local"),
            "sql=" & Path.Combine(work, "sql"), "sqllocal=" & Path.Combine(work, "sqllocal"), "tarih=" & If(tarih, bugun), ""))
    End Sub

    Private Function Tarih() As String
        ' Takes the text after the first "tarih=", trimmed; if the key is missing, index 1 throws
        ' and the test fails.
        Return File.ReadAllText(Path.Combine(programDir, "bilgi.rst")).Split({"tarih="}, StringSplitOptions.None)(1).Trim()
    End Function

    Private Sub Sql(ByVal komut As String, ByVal ParamArray degerler() As Object)
        ' The test fails here if mysqlbaglan returns False.
        Assert.True(mysqlbaglan())
        Dim com As New MySqlCommand(komut, cn)
        For i As Integer = 0 To degerler.Length - 1
            com.Parameters.AddWithValue("@p" & i, degerler(i))
        Next
        com.ExecuteNonQuery()
        cn.Close()
    End Sub

    ''' <summary>Adds a 1_scan row for day gun and, unless dosyaYok, its file in local.</summary>
    Private Function Kayit(ByVal kayitno As Integer, ByVal gun As Date, Optional ByVal dosyaYok As Boolean = False) As String
        ' guntar holds the day as eight digits, year first, as yyyyMMdd gives them.
        Sql("insert into 1_scan (kayitno, did, yer, tip, guntar) values (@p0, @p1, @p2, @p3, @p4)", kayitno, 3, "A", 2, gun.ToString("yyyyMMdd"))
        ' For kayitno 4 this gives "4_3_A_2_1.rst", the name the tests expect to find in yedek
        ' after a run.
        Dim isim As String = kayitno & "_3_A_2_1.rst"
        If Not dosyaYok Then File.WriteAllText(Path.Combine(work, "local", isim), "scan " & kayitno)
        Return isim
    End Function

    Private Function Log(Optional ByVal dizin As String = Nothing) As String
        Dim dosya As String = Path.Combine(If(dizin, programDir), Now.Year & "-log.txt")
        ' A missing log reads as empty, so Contains checks work before the run writes anything.
        Return If(File.Exists(dosya), File.ReadAllText(dosya), "")
    End Function

    Private Function Gonderildi(ByVal isim As String) As Boolean
        Return File.Exists(Path.Combine(yedek, isim))
    End Function

    Private Sub Basla()
        ' Invoke returns only after the click handler returns, so the assertions that follow Basla
        ' treat the run as finished.
        form.Invoke(Sub() form.Button1.PerformClick())
    End Sub

    ''' <summary>
    ''' Waits, while the run goes on, until the log holds metin or a minute has passed.
    ''' </summary>
    Private Sub Bekle(ByVal metin As String, Optional ByVal dizin As String = Nothing)
        Dim sure As Stopwatch = Stopwatch.StartNew()
        ' Polls every 200 ms; on timeout it returns without failing, and the assertions after it
        ' report the failure.
        Do Until Log(dizin).Contains(metin) OrElse sure.Elapsed.TotalSeconds > 60
            Thread.Sleep(200)
        Loop
    End Sub

    <Fact>
    Public Sub ServiceStartChecksConnectionsRunsOnScheduleAndStopLogs()
        ' A copy of the program with bilgi.rst of its own, so the fixture's form does not run too.
        Dim servis As String = Path.Combine(work, "servis")
        Directory.CreateDirectory(servis)
        For Each dosya As String In Directory.GetFiles(programDir)
            File.Copy(dosya, Path.Combine(servis, Path.GetFileName(dosya)))
        Next
        File.WriteAllText(Path.Combine(servis, Now.Year & "-log.txt"), "eski kayit" & vbLf)
        ' Past second 40, waits for the next minute so the saat1 minute written below stays
        ' current for at least 20 seconds while the service starts; at second 45 it sleeps 15
        ' seconds.
        If Now.Second > 40 Then Thread.Sleep((60 - Now.Second) * 1000)
        Bilgi(saat1:=Format(Now, "HH:mm"), dizin:=servis)
        Dim isim As String = Kayit(1, Today)
        ' --no-daemon keeps mono-service in the foreground so its process can be killed and waited
        ' on; -l: names the lock file.
        Dim service As Process = Process.Start(New ProcessStartInfo("mono-service",
            "--no-daemon -l:" & Path.Combine(work, "lock") & " """ & Path.Combine(servis, "MITEVIO.exe") & """") With {.UseShellExecute = False})
        Bekle("Yedekleme Bitiş", servis)
        ' SIGTERM stops the service; the test then expects "Program Kapandı" in the log.
        Process.Start("kill", "-TERM " & service.Id).WaitForExit()
        Assert.True(service.WaitForExit(30000))
        Dim satirlar As String = Log(servis)
        Assert.DoesNotContain("eski kayit", satirlar)
        Assert.Contains("Program açıldı", satirlar)
        Assert.Contains("Mysql Testi Bağlandı", satirlar)
        Assert.Contains("Ftp Testi Bağlandı", satirlar)
        Assert.Contains("Yedekleme Bitiş", satirlar)
        Assert.True(Gonderildi(isim))
        Assert.Contains("Program Kapandı", satirlar)
    End Sub

    <Fact>
    Public Sub FtpUnreachableFailsCheckAndRunKeepsTarih()
        ' The test expects no FTP server to answer at this address.
        Bilgi(ip:="127.0.0.2")
        Dim isim As String = Kayit(1, Today)
        form.Invoke(Sub() form.baglantitesti())
        Assert.Contains("Ftp Testi Bağlanmadı", Log())
        Assert.Equal("FTP BAĞLI DEĞİL", form.Label1.Text)
        Basla()
        Assert.Contains("FTP BAĞLANMADI", Log())
        Assert.DoesNotContain("Yedekleme Başlama", Log())
        Assert.False(Gonderildi(isim))
        ' A failed run must leave tarih at today.
        Assert.Equal(bugun, Tarih())
    End Sub

    <Fact>
    Public Sub BaslaUploadsFilesFromTarihOnDatabaseArchiveAndLog()
        ' Today's and tomorrow's rows are on or after tarih and must be sent; yesterday's is
        ' earlier and must not be; row 4 has no file and must be logged as "--name" followed by
        ' two spaces.
        Dim bugunku As String = Kayit(1, Today)
        Dim yarinki As String = Kayit(2, Today.AddDays(1))
        Dim dunku As String = Kayit(3, Today.AddDays(-1))
        Dim eksik As String = Kayit(4, Today, dosyaYok:=True)
        File.WriteAllText(Path.Combine(work, "sql", "1_scan.ibd"), "tablo")
        Basla()
        Assert.True(Gonderildi(bugunku))
        Assert.Equal("scan 2", File.ReadAllText(Path.Combine(yedek, yarinki)))
        Assert.False(Gonderildi(dunku))
        Assert.False(Gonderildi(eksik))
        Assert.Contains("--" & eksik & "  ", Log())
        Assert.True(Gonderildi(Path.Combine("log", Now.Year & "-log.txt")))
        ' 7z l -slt prints Type, Path and Method lines for the archive, which is 7z with LZMA
        ' despite its .zip name.
        Dim liste As New ProcessStartInfo("7z", "l -slt " & Path.Combine(yedek, "sql", bugun & ".zip")) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim arsiv As String = Process.Start(liste).StandardOutput.ReadToEnd()
        Assert.Contains("Type = 7z", arsiv)
        Assert.Contains("Path = 1_scan.ibd", arsiv)
        Assert.Contains("Method = LZMA:", arsiv)
        Assert.Equal(yarin, Tarih())
    End Sub

    <Fact>
    Public Sub BaslaWithEmptyTarihSendsEveryRecord()
        ' With tarih empty, a row from three years ago must still be sent.
        Bilgi(tarih:="")
        Dim eski As String = Kayit(1, Today.AddYears(-3))
        Basla()
        Assert.True(Gonderildi(eski))
        Assert.Equal(yarin, Tarih())
    End Sub

    <Fact>
    Public Sub ZipOrLogUploadFailureStillEndsRun()
        Directory.Delete(Path.Combine(work, "sql"))
        Basla()
        ' Split(...)(1) throws unless "Zip hata" is logged; the run is then expected to log "Sql
        ' Servis Start" after it.
        Assert.Contains("Sql Servis Start", Log().Split({"Zip hata"}, StringSplitOptions.None)(1))
        Assert.False(Gonderildi(Path.Combine("sql", bugun & ".zip")))
        Assert.Equal(bugun, Tarih())

        Directory.CreateDirectory(Path.Combine(work, "sql"))
        Directory.Delete(Path.Combine(yedek, "log"))
        Try
            ' BeginInvoke with a 60-second wait lets the test fail by timeout instead of hanging
            ' if the run never ends.
            Dim run As IAsyncResult = form.BeginInvoke(Sub() form.Button1.PerformClick())
            Assert.True(run.AsyncWaitHandle.WaitOne(60000))
        Finally
            ' Recreating the folder in Finally keeps later tests' log uploads working even when
            ' the wait fails.
            Directory.CreateDirectory(Path.Combine(yedek, "log"))
        End Try
        Assert.Contains("Logo Gonderme hata", Log())
        Assert.True(Gonderildi(Path.Combine("sql", bugun & ".zip")))
        Assert.Equal(yarin, Tarih())
    End Sub

    Private Function Calismalar() As Integer
        ' n occurrences of the marker split the log into n+1 pieces.
        Return Log().Split({"Yedekleme Başlama"}, StringSplitOptions.None).Length - 1
    End Function

    <Fact>
    Public Sub ScheduleRunsOnceAtMatchingTimeAfterFailedRuns()
        ' With the table renamed the run's query fails; Finally restores the name for the other
        ' tests.
        Sql("rename table 1_scan to 1_scan_yok")
        Try
            Basla()
        Finally
            Sql("rename table 1_scan_yok to 1_scan")
        End Try
        Assert.Contains("Yedekleme hata", Log())
        File.Delete(logFile)
        ' Minutes in which no earlier test has started a run; in the first the FTP server is down.
        Thread.Sleep((60 - Now.Second) * 1000)
        Bilgi(ip:="127.0.0.2", saat1:=Format(Now, "HH:mm"))
        Bekle("FTP BAĞLANMADI")
        Assert.Equal("FTP BAĞLI DEĞİL", form.Label1.Text)
        ' With saat1 30 minutes ahead, the test expects oku to start no run.
        Bilgi(saat1:=Format(Now.AddMinutes(30), "HH:mm"))
        form.Invoke(Sub() form.oku())
        Assert.Equal(0, Calismalar())
        Thread.Sleep((60 - Now.Second) * 1000)
        Bilgi(saat1:=Format(Now, "HH:mm"))
        Bekle("Yedekleme Bitiş")
        Assert.Equal(1, Calismalar())
        Assert.Equal(yarin, Tarih())
        ' A second oku in the same minute, after the run, is expected not to start another.
        form.Invoke(Sub() form.oku())
        Assert.Equal(1, Calismalar())
    End Sub

    <Fact>
    Public Sub StopEndsRunAfterFileInFlight()
        Dim isimler() As String = {Kayit(1, Today), Kayit(2, Today), Kayit(3, Today)}
        ' Queued with BeginInvoke, the stop click can run only when the UI thread handles messages
        ' during Button1's handler; the test expects exactly one file sent and tarih left at
        ' today.
        form.Invoke(Sub()
                        form.BeginInvoke(Sub() form.Button2.PerformClick())
                        form.Button1.PerformClick()
                    End Sub)
        Assert.Single(isimler.Where(AddressOf Gonderildi))
        Assert.Equal(bugun, Tarih())
        ' A full run afterwards must leave every file in yedek and advance tarih to tomorrow.
        Basla()
        Assert.All(isimler, Sub(isim) Assert.True(Gonderildi(isim)))
        Assert.Equal(yarin, Tarih())
    End Sub
End Class
