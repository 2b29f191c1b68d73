Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports Ionic.Zip

''' <summary>
''' Tests drive the default Form1 on the shared UI thread against FTP folders under run/ftp.
''' Form1_Load runs only in the first test that calls LoadForm1; later tests reuse that loaded form
''' with fresh settings from Prepare.
''' </summary>
Public Class FormTests
    ' One tick of a timer's handler: TimerTransmit's, or the one named
    Private Shared Sub Tick(f As SynchroClient.Form1, Optional handler As String = "TimerTransmit_Tick")
        ' The handler is looked up as a non-public instance method and called on the UI thread
        ' with a Nothing sender, so a tick happens at once instead of after the timer interval.
        Ui(Sub() f.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty}))
    End Sub

    Private Shared Function Received() As Boolean
        ' A send cycle goes on after the tick returns. This log marker of the receive stage is
        ' what the tests wait for as the sign that the cycle got that far.
        Return LogText().Contains("FTP受信：")
    End Function

    ''' <summary>
    ''' LoadLog and LoadTimer were captured at the first Form1 show. If another test loaded Form1
    ''' first, these are that load's values.
    ''' </summary>
    <Fact> Public Sub Form1Load_ChecksBothFoldersThenStartsTheTimerAndTheService()
        LoadForm1("load")
        Assert.Contains("受信元へのFTP送信テストに成功しました", LoadLog)
        ' Enabled and Interval joined. TxInterval is "1" in Settings, and the expected 60000 is 1
        ' × 60000 ms.
        Assert.Equal("True 60000", LoadTimer)
        ' Port 600 is where ServiceClass is published over HTTP, so a TCP connection shows the
        ' service is listening.
        Using c As New TcpClient("127.0.0.1", 600)
            Assert.True(c.Connected)
        End Using
        ' With good settings the check gives 0 and leaves no file behind in the send folder.
        Assert.Equal(0, Ui(Function() Form1().checkFtpUri()))
        Assert.Empty(Directory.GetFiles(FtpFolder("send")))
    End Sub

    ''' <summary>
    ''' Each case changes one thing at a time. A wrong password gives 4. The password is then
    ''' restored, so that only the missing receive folder gives 5. An unresolvable ping host gives
    ''' 2.
    ''' </summary>
    <Fact> Public Sub CheckFtpUri_Gives2And4ForTheSendSide_5ForTheReceiveSide()
        LoadForm1("codes")
        Dim f = Form1()
        FtpPassword = "wrong"
        Assert.Equal(4, Ui(Function() f.checkFtpUri()))
        FtpPassword = "synchro"
        strAdrRcv = "127.0.0.1/" & FtpDir & "/missing"
        Assert.Equal(5, Ui(Function() f.checkFtpUri()))
        strAdrPing = "nohost.invalid"
        Assert.Equal(2, Ui(Function() f.checkFtpUri()))
    End Sub

    ''' <summary>
    ''' Two zips share the same content. 0019999 starts with TouhyokuCode "001" and must be applied
    ''' and moved to backup; 0009999 belongs to another code and must stay.
    ''' </summary>
    <Fact> Public Sub ScheduledTick_SendsTheUnsentRowsAndAppliesTheReceivedZipOfThisDistrict()
        LoadForm1("scheduled")
        Dim f = Form1()
        File.WriteAllLines(Path.Combine(WorkDir, "0019999.csv"), {CsvRow(1007, "1", "受信", Date.Now)})
        Assert.True(f.Zip圧縮(WorkDir & "\0019999.csv", Path.Combine(FtpFolder("rcv"), "0019999.zip"), ZipPassword))
        File.Copy(Path.Combine(FtpFolder("rcv"), "0019999.zip"), Path.Combine(FtpFolder("rcv"), "0009999.zip"))
        ' The CSV is deleted, so row 1007 exists only inside the zip, and its 投票場所 later proves
        ' the zip was applied.
        File.Delete(Path.Combine(WorkDir, "0019999.csv"))
        Tick(f)
        Assert.True(WaitFor(AddressOf Received), LogText())
        Dim sent = Directory.GetFiles(FtpFolder("send")).Single()
        ' A scheduled send's file name ends in 0, while a manual send's ends in 1.
        Assert.EndsWith("0.zip", sent)
        Using zip = ZipFile.Read(sent), csv As New MemoryStream
            zip(0).ExtractWithPassword(csv, ZipPassword)
            ' Four CRLF-separated lines: the same four unsent rows (1001, 1002, 1003, 1006) that
            ' MdbTests selects from this fixture.
            Assert.Equal(4, Text.Encoding.UTF8.GetString(csv.ToArray()).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
        End Using
        Assert.True(File.Exists(Path.Combine(WorkDir, "csvbackup", Path.GetFileNameWithoutExtension(sent) & ".csv")))
        Assert.Equal(0, Query("SELECT * FROM 投票情報 WHERE 送信日時 IS NULL OR 変更日時 > 送信日時;").Rows.Count)
        Assert.Equal({"0009999.zip"}, Directory.GetFiles(FtpFolder("rcv")).Select(Function(n) Path.GetFileName(n)))
        Assert.True(File.Exists(Path.Combine(FtpFolder("rcv/backup"), "0019999.zip")))
        Assert.Equal("受信", Query("SELECT 投票場所 FROM 投票情報 WHERE 個人番号 = @p0;", 1007).Rows(0)(0))
        Assert.Empty(Directory.GetFiles(WorkDir, "*.zip"))
    End Sub

    ''' <summary>
    ''' Busy refuses the menu item before it logs anything. After the flag clears, the same click
    ''' sends at once.
    ''' </summary>
    <Fact> Public Sub ManualSend_IsRefusedWhileBusy_ElseSendsAtOnceWithAFileNameEndingIn1()
        LoadForm1("manual")
        Dim f = Form1()
        bBusyFlag = True
        Ui(Sub() f.手動送信ToolStripMenuItem.PerformClick())
        Assert.DoesNotContain("手動送信メニューが押されました。", LogText())
        bBusyFlag = False
        Ui(Sub() f.手動送信ToolStripMenuItem.PerformClick())
        Assert.True(WaitFor(AddressOf Received), LogText())
        Assert.EndsWith("1.zip", Directory.GetFiles(FtpFolder("send")).Single())
        Assert.Contains("手動送信に成功しました。", LogText())
    End Sub

    ''' <summary>
    ''' After a send, timerBallon is shortened to 100 ms. Once it has stopped, a second manual send
    ''' queued on the UI thread must still run, which shows the form's thread keeps answering.
    ''' </summary>
    <Fact> Public Sub BalloonTimer_HidesTheBalloonOnTheFormsThread_WhichGoesOnAnswering()
        LoadForm1("balloon")
        Dim f = Form1()
        Ui(Sub() f.手動送信ToolStripMenuItem.PerformClick())
        Assert.True(WaitFor(AddressOf Received), LogText())
        f.timerBallon.Interval = 100
        Assert.True(WaitFor(Function() Not f.timerBallon.Enabled))
        ' The first zip is removed, so the count of 1 afterwards can only be the second send.
        File.Delete(Directory.GetFiles(FtpFolder("send")).Single())
        Dim visible As Boolean
        UiLater(Sub()
                    f.手動送信ToolStripMenuItem.PerformClick()
                    visible = f.NotifyIcon1.Visible
                End Sub)
        Assert.True(WaitFor(Function() Directory.GetFiles(FtpFolder("send")).Length = 1), LogText())
        Assert.True(visible)
    End Sub

    Private Shared Function CallRemote(host As String) As Integer
        ' RemoteCaller.exe runs under mono from Bin. A non-zero exit code means its remote call
        ' failed; the wait is capped at 30 s.
        Dim caller = Process.Start(New ProcessStartInfo("mono", "RemoteCaller.exe " & host) With {.WorkingDirectory = Bin, .UseShellExecute = False})
        Assert.True(caller.WaitForExit(30000))
        Return caller.ExitCode
    End Function

    <Fact> Public Sub RemoteRequest_FromTheVotingSystemStartsTheManualSend_OnlyFromThisMachine()
        LoadForm1("remote")
        ' The first IPv4 address of the interface that Prepare placed in tblNetworkName(1).
        Dim lan = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().Single(Function(n) n.Name = tblNetworkName(1)).GetIPProperties().UnicastAddresses.
            First(Function(a) a.Address.AddressFamily = AddressFamily.InterNetwork).Address
        Assert.NotEqual(0, CallRemote(lan.ToString()))
        ' This pause gives a send that was wrongly started time to reach the log before the
        ' negative check.
        Thread.Sleep(500)
        Assert.DoesNotContain("手動送信メニューが押されました。", LogText())
        Assert.Equal(0, CallRemote("127.0.0.1"))
        Assert.True(WaitFor(AddressOf Received), LogText())
        Assert.Contains("手動送信メニューが押されました。", LogText())
        Assert.EndsWith("1.zip", Directory.GetFiles(FtpFolder("send")).Single())
    End Sub

    ' ScmTransmit's upload: a refused login and a local file that cannot be read are logged as failures.
    <Fact> Public Sub FtpTransmitPut_LogsARefusedLoginAndAnUnreadableLocalFile()
        ' Only Prepare runs, and ftpTransmit_Put is called from the test thread. Failures are
        ' found by waiting for the log line, which names the local path.
        Prepare("put")
        Dim local = Path.Combine(SiteDir, "put.zip")
        File.WriteAllText(local, "data")
        gFtp.Address = "127.0.0.1"
        gFtp.User = "synchro"
        gFtp.Password = "wrong"
        instScmTransmit.ftpTransmit_Put("/" & FtpDir & "/send/a.zip", local)
        Assert.True(WaitFor(Function() LogText().Contains("FTP送信に失敗しました。" & local & " ")), LogText())
        gFtp.Password = "synchro"
        ' Good credentials, but a local path that does not exist.
        instScmTransmit.ftpTransmit_Put("/" & FtpDir & "/send/b.zip", local & ".missing")
        Assert.True(WaitFor(Function() LogText().Contains("FTP送信に失敗しました。" & local & ".missing")), LogText())
    End Sub

    <Fact> Public Sub PingRetry_RunsTheVpnBatchAfterTheRetriesAndSchedulesTheNextTry()
        LoadForm1("retry")
        Dim f = Form1()
        Dim bat = Path.Combine(Application.StartupPath, "VPNリトライ.bat")
        Dim marker = Path.Combine(SiteDir, "vpn-ran")
        ' A shell script under the .bat name, made executable, so running it leaves the marker
        ' file.
        File.WriteAllText(bat, "#!/bin/sh" & vbLf & "touch '" & marker & "'" & vbLf)
        Process.Start("chmod", "+x '" & bat & "'").WaitForExit()
        Try
            strAdrPing = "nohost.invalid"
            ' The ping host never resolves. With a 200 ms retry interval, the retries end quickly
            ' and the batch runs.
            intFtpRetryInterval = 200
            Tick(f)
            Assert.True(WaitFor(Function() File.Exists(marker)), LogText())
            ' After the batch, TimerTransmit stays enabled with the retry interval as its next
            ' delay, and nothing has been sent.
            Assert.Equal(200, f.TimerTransmit.Interval)
            Assert.True(f.TimerTransmit.Enabled)
            Assert.Empty(Directory.GetFiles(FtpFolder("send")))
        Finally
            ' In Finally, so the timer stops and the batch file goes even when an assertion fails,
            ' and the next test is not affected.
            Ui(Sub() f.TimerTransmit.Enabled = False)
            File.Delete(bat)
        End Try
    End Sub

    ' A retry whose ping answers: a failed send skips the receive; in wireless mode the adapter goes off after the receive.
    <Fact> Public Sub PingRetry_ThatAnswers_ReceivesOnlyAfterASend_AndSwitchesTheAdapterOffAfterTheReceive()
        LoadForm1("retry-ok")
        Dim f = Form1()
        ' Each retry sets iPingRetryCnt to 4 and runs PingIntevalTimer_Tick once directly.
        Dim retry = Sub()
                        iPingRetryCnt = 4
                        Tick(f, "PingIntevalTimer_Tick")
                    End Sub
        ' An empty zip that is still present after the failed send proves that the receive was
        ' skipped.
        File.WriteAllText(Path.Combine(FtpFolder("rcv"), "0019999.zip"), "")
        strAdrSend = "127.0.0.1/" & FtpDir & "/missing"
        retry()
        Assert.Contains("FTP送信: 送信失敗", LogText())
        ' This pause lets a wrongly started receive reach the log before the negative check.
        Thread.Sleep(500)
        Assert.DoesNotContain("FTP受信開始", LogText())
        Assert.True(File.Exists(Path.Combine(FtpFolder("rcv"), "0019999.zip")))
        Dim netsh = Path.Combine(SiteDir, "netsh.log")
        ' Adapter switches are read back as lines of the file named by NETSH_LOG.
        Environment.SetEnvironmentVariable("NETSH_LOG", netsh)
        intSentaku = 1
        curNetworkName = tblNetworkName(1)
        strAdrSend = "127.0.0.1/" & FtpDir & "/send"
        retry()
        Assert.True(WaitFor(AddressOf Received), LogText())
        Assert.True(WaitFor(Function() File.Exists(netsh)))
        Thread.Sleep(500)
        ' Only one line: the adapter goes off after the receive. This retry path logs no
        ' switch-on.
        Assert.Equal({curNetworkName & " disabled"}, File.ReadAllLines(netsh))
    End Sub

    <Fact> Public Sub WirelessMode_DisablesTheAdapterAfterTheCheck_EnablesItForASend_AndDisablesItAfter()
        LoadForm1("wireless")
        Dim f = Form1()
        Dim netsh = Path.Combine(SiteDir, "netsh.log")
        Environment.SetEnvironmentVariable("NETSH_LOG", netsh)
        ' 設定 → DlgSet with the adapter chosen → the connection check runs again
        UiLater(Sub() f.設定ToolStripMenuItem.PerformClick())
        Assert.True(DialogShown(Of SynchroClient.DlgSet)())
        Ui(Sub()
               Dim d = SynchroClient.My.MyProject.Forms.DlgSet
               d.cmbNetworkAdapter.SelectedIndex = 1
               d.OK_Button.PerformClick()
           End Sub)
        Assert.True(WaitFor(Function() File.Exists(netsh)))
        Assert.Equal(1, intSentaku)
        Tick(f)
        Assert.True(WaitFor(AddressOf Received), LogText())
        Dim name = tblNetworkName(1)
        Assert.True(WaitFor(Function() File.ReadAllLines(netsh).Length = 3))
        ' First line: disabled after the connection check. Then the tick enables the adapter for
        ' the send and disables it after the receive.
        Assert.Equal({name & " disabled", name & " enabled", name & " disabled"}, File.ReadAllLines(netsh))
        Assert.True(getIPEnabledNetworkAdapter(tblNetworkAdapter(1)))
        Assert.False(getIPEnabledNetworkAdapter("no-such-adapter"))
        ' an adapter that never gets an address: the wait for it ends after the retry interval
        curNetworkAdapter = "no-such-adapter"
        intFtpRetryInterval = 500
        ' IsBackground means a wait that never ended could not keep the test host alive. Join
        ' bounds the check at 20 s.
        Dim waiter As New Thread(AddressOf f.enableNetworkAdapter) With {.IsBackground = True}
        waiter.Start()
        Assert.True(waiter.Join(20000))
    End Sub

End Class
