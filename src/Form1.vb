Imports System.IO
Imports System.Net.Mail
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Security.AccessControl
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports Ionic.Zip
Imports System.Runtime.Remoting.Channels.Http
Imports System.Runtime.Remoting.Channels
''' <summary>
''' Tray-resident main form. A transmit timer drives each cycle: selected rows are read from an
''' Access database, written to a CSV file, zipped and uploaded by FTP. A matching zip is then
''' downloaded from the receive server, unpacked and merged back into the same database. Settings,
''' manual sending, a loopback Remoting endpoint and a set of test buttons all feed into this same
''' cycle, and they coordinate through shared flags such as bBusyFlag and manualTxMode.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Form1_Load calls this with bRevert 0 to get the form's own window menu, so that the close
    ''' command can be taken out of it.
    ''' </summary>
    Public Declare Function GetSystemMenu Lib "user32.dll" _
     (ByVal hwnd As IntPtr, ByVal bRevert As Long) As IntPtr
    ''' <summary>
    ''' This is the window-menu command id of Close. Removing it, together with Form1_FormClosing
    ''' cancelling the close, means the frame cannot end the program.
    ''' </summary>
    Public Const SC_CLOSE As Long = &HF060&
    Public Declare Function RemoveMenu Lib "user32.dll" _
          (ByVal hMenu As IntPtr, _
           ByVal nPosition As Long, ByVal wFlags As Long) As Long
    ''' <summary>
    ''' This tells RemoveMenu that nPosition holds a command id such as SC_CLOSE, not a zero-based
    ''' item index.
    ''' </summary>
    Public Const MF_BYCOMMAND As Long = &H0&
    ''' <summary>
    ''' This is the format that ToGG uses for Jet date literals: four-digit year, two-digit month
    ''' and two-digit day, separated by slashes. It is used by GetSqlDayValue and GetSqlDayValueJet.
    ''' </summary>
    Public Const GGDATE_SLASH As String = "yyyy/MM/dd"
    ''' <summary>
    ''' dispBaloonWindow arms this timer for 60 seconds, and its Elapsed event runs deleteBallon.
    ''' Form1_Load sets SynchronizingObject, so the handler runs on the form's thread.
    ''' </summary>
    Public timerBallon As New System.Timers.Timer
    ''' <summary>
    ''' This holds the full path of the CSV being sent. ThreadFTP送信 builds it by joining myWorkPlace
    ''' and CsvFileName, and on success moves the file from here into csvbackup.
    ''' </summary>
    Public strCSVFileName As String = String.Empty
    ''' <summary>
    ''' This holds the full path of the zip built from the CSV. It shares the CSV's base name and is
    ''' deleted after a successful write-back or after a failed upload.
    ''' </summary>
    Public strZIPFileName As String = String.Empty
    ''' <summary>
    ''' This object is published over Remoting by OpenService. Its CallClient event is wired in the
    ''' constructor and leads to SendFromCalvoLin.
    ''' </summary>
    Private WithEvents remoteService As New app436Class.ServiceClass

    ''' <summary>
    ''' The CallClient handler is attached here, before Form1_Load runs OpenService, so the object
    ''' is already wired when it is first exposed to callers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler remoteService.CallClient, AddressOf SendFromCalvoLin
    End Sub

    ''' <summary>
    ''' Startup runs in this order: disable Close, wire the balloon timer, check adapters and
    ''' addresses, run the connection test, and offer the settings dialog on failure. It then
    ''' switches the wireless adapter off while idle, starts TimerTransmit and opens the Remoting
    ''' service. Every early Exit Sub skips both the timer start and OpenService.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The menu handle comes from the live window, so this must run after the handle exists,
        ' which is the case in Load.
        Dim hMenu As IntPtr = GetSystemMenu(Me.Handle, 0)
        RemoveMenu(hMenu, SC_CLOSE, MF_BYCOMMAND)
        AddHandler timerBallon.Elapsed, AddressOf deleteBallon
        ' Without a SynchronizingObject, System.Timers.Timer would raise Elapsed on a thread-pool
        ' thread. deleteBallon changes NotifyIcon1, so it is kept on the form's thread.
        timerBallon.SynchronizingObject = Me
        ' A UBound of 0 or -1 ends startup here. The transmit timer and the Remoting channel are
        ' then never started for this run.
        If UBound(tblNetworkAdapter) <= 0 Then
            '　有効ネットワークがある場合は続行,、なしならAPI GetAdapters関数Get列挙時に終了済
            Exit Sub
        End If
        ' If either FTP address is empty, nothing can be tested or sent, so startup stops without
        ' arming TimerTransmit.
        If strAdrSend.Length = 0 Or strAdrRcv.Length = 0 Then
            Exit Sub
        End If
        If NetworkInterface.GetIsNetworkAvailable Then
        End If
        ' The result codes come from checkFtpUri: 0 means all checks passed, 1 means loopback ping
        ' failed, 2 and 3 mean the send or receive ping failed, and 4 and 5 mean the send or
        ' receive FTP upload failed.
        Dim ret As Integer = checkFtpUri()

        Select Case ret
            Case 1
                ' On Yes the tray icon is disposed before closing so no orphan icon is left. On
                ' No, execution falls through and the timer is started anyway.
                If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "自身から Ping 応答がありません。" & vbCrLf & "終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                    NotifyIcon1.Dispose()
                    Me.Close()
                    Me.Dispose()
                End If
            ' Codes 2 and 4 both point at the send side. The settings dialog is opened so the user
            ' can correct it, and then FTP送信テスト re-runs the whole check with the reloaded
            ' settings.
            Case 2, 4
                MessageBox.Show(Me, "「送信先」へのアクセスが出来ませんでした。" & vbCrLf & "設定を見直して下さい。", "ＦＴＰ送信テスト", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' gDlgSetFocusId is set before DlgSet is shown: 2 on the send-side path and 3 on
                ' the receive-side path.
                gDlgSetFocusId = 2
                If Windows.Forms.DialogResult.OK = DlgSet.ShowDialog Then     '不正時キャンセルすると nothing
                    ' After OK, bSystemEndFlg decides between closing the application and
                    ' retesting with the new settings.
                    If bSystemEndFlg = True Then
                        MessageBox.Show(Me, "システムを終了します。", "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        NotifyIcon1.Dispose()
                        Me.Close()
                        Me.Dispose()
                    Else
                        ' If the retest fails, startup returns here without enabling TimerTransmit
                        ' or calling OpenService.
                        If FTP送信テスト() = False Then
                            Exit Sub
                        End If
                    End If
                End If

            ' This mirrors the send-side branch for codes 3 and 5, which point at the receive
            ' server.
            Case 3, 5
                MessageBox.Show(Me, "「受信元」へのアクセスが出来ませんでした。" & vbCrLf & "設定を見直して下さい。", "ＦＴＰ送信テスト", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                gDlgSetFocusId = 3
                If Windows.Forms.DialogResult.OK = DlgSet.ShowDialog Then     '不正時キャンセルすると nothing
                    If bSystemEndFlg = True Then
                        MessageBox.Show(Me, "システムを終了します。", "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        NotifyIcon1.Dispose()
                        Me.Close()
                        Me.Dispose()
                    Else
                        If FTP送信テスト() = False Then
                            Exit Sub
                        End If
                    End If
                End If
        End Select
        '無線利用なら待機中にネットワークを断にする。
        If intSentaku > 0 Then
            SwitchNetworkInterface(curNetworkName, False)
            ' If the configured interval is zero or negative on this path, it falls back to 600000
            ' ms, which is 10 minutes. On the other path a non-positive value is passed to the
            ' timer as is.
            If intFtpTxInterval <= 0 Then
                intFtpTxInterval = 600000
            End If
        End If
        ' intFtpTxInterval is already in milliseconds. For example, a TxInterval setting of "5"
        ' becomes 300000 in config読出し.
        TimerTransmit.Interval = intFtpTxInterval
        TimerTransmit.Enabled = True

        ' The Remoting endpoint opens last, so a remote send request can only arrive once
        ' TimerTransmit has an interval, which the manual-send path reuses.
        OpenService()
    End Sub
    ''' <summary>
    ''' This powers the named adapter on and polls getIPEnabledNetworkAdapter every 500 ms until it
    ''' reports an address or intFtpRetryInterval has elapsed. For example, a 30000 ms retry
    ''' interval allows about 60 polls. It then always waits a further 6 seconds. The whole wait
    ''' runs on the thread that calls it, which in TimerTransmit_Tick is the form thread.
    ''' </summary>
    Public Sub enableNetworkAdapter()
        Dim connected As Boolean = False
        Dim waitLimit As DateTime = DateTime.Now.AddMilliseconds(intFtpRetryInterval)
        SwitchNetworkInterface(curNetworkName, True)
        ' Stopping at the retry interval even when not connected is deliberate: the ping that
        ' follows then fails and hands over to the PingIntevalTimer retry loop.
        Do Until connected Or DateTime.Now > waitLimit    '接続待ちはリトライ間隔まで（その後のPING失敗でリトライする）
            connected = getIPEnabledNetworkAdapter(curNetworkAdapter)
            If Not connected Then System.Threading.Thread.Sleep(500)
        Loop
        System.Threading.Thread.Sleep(6000) ' pause 6 seconds to allow connection to server
    End Sub
    ''' <summary>
    ''' This re-runs the connection test after the settings dialog was accepted. It reloads the
    ''' configuration, refreshes the adapter state and calls checkFtpUri. A failure code either
    ''' closes the application or reloads the settings and returns the default False. Reaching the
    ''' end powers the adapter down when intSentaku is 1, shows a success balloon and returns True.
    ''' </summary>
    Private Function FTP送信テスト() As Boolean
        Dim bRet As Boolean
        ' The configuration is read first because the dialog may have just written new addresses,
        ' intervals or credentials, and checkFtpUri reads only the shared globals.
        config読出し()
        bRet = getIPEnabledNetworkAdapter(curNetworkAdapter)

        Dim ret As Integer = checkFtpUri()
        Select Case ret
            ' When No is chosen for code 1, the Select ends without returning, so the method
            ' continues to the adapter power-down and the success balloon.
            Case 1
                If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "自身から Ping 応答がありません。" & vbCrLf & "終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                    NotifyIcon1.Dispose()
                    Me.Close()
                    Me.Dispose()
                    Exit Function
                End If

            Case 2, 4
                If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "送信先へアクセスできませんでした。" & vbCrLf & "シンクロ君クライアントを終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                    NotifyIcon1.Dispose()
                    Me.Close()
                    Me.Dispose()
                    Exit Function
                End If
                ' Exit Function here leaves the Boolean result at its default of False, which
                ' makes Form1_Load return before starting the timer.
                config読出し()
                Exit Function

            Case 3, 5
                If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "受信元へアクセスできませんでした。" & vbCrLf & "シンクロ君クライアントを終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                    NotifyIcon1.Dispose()
                    Me.Close()
                    Me.Dispose()
                    Exit Function
                End If
                config読出し()
                Exit Function
        End Select
        ' Only the value 1 switches the adapter off here. Form1_Load and the receive path test
        ' intSentaku > 0 instead.
        If intSentaku = 1 Then
            SwitchNetworkInterface(curNetworkName, False)
        End If
        dispBaloonWindow("ＦＴＰ送信テストは正常終了しました。", 0)
        Return True
    End Function
    ''' <summary>
    ''' Hiding and re-showing the tray icon removes any balloon still on screen. The timer is
    ''' disabled first, so despite AutoReset this runs once for each dispBaloonWindow call.
    ''' </summary>
    Public Sub deleteBallon()
        timerBallon.Enabled = False
        NotifyIcon1.Visible = False
        NotifyIcon1.Visible = True
    End Sub
    ''' <summary>
    ''' This is the real exit path. Close on its own would be cancelled by Form1_FormClosing, so the
    ''' form is disposed and Application.Exit then ends the message loop.
    ''' </summary>
    Private Sub 終了ToolStripMenuItem_Click(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles 終了ToolStripMenuItem.Click

        ' The icon is hidden before exiting so it does not linger in the notification area until
        ' the mouse passes over it.
        NotifyIcon1.Visible = False
        Me.Close()
        Me.Dispose()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' The settings menu is refused while a transfer is running. It stops the transmit timer while
    ''' the dialog is open. After OK it reloads and retests; after Cancel it retests with the
    ''' settings already in force. The timer is restarted only on the paths that reach the end of
    ''' the handler; every failure branch returns with TimerTransmit still disabled.
    ''' </summary>
    Private Sub 設定ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 設定ToolStripMenuItem.Click
        If bBusyFlag Then
            dispBaloonWindow(errMsgBusyBallon, 1)
            Exit Sub
        End If
        ' Stopping the timer first prevents a tick from starting a transfer with half-changed
        ' global settings while the modal dialog is open.
        TimerTransmit.Enabled = False
        If Windows.Forms.DialogResult.OK = DlgSet.ShowDialog Then     '不正時キャンセルすると nothing
            If bSystemEndFlg = True Then
                ' When the dialog ends the system, the message appears only if there is no usable
                ' adapter, but the form closes in both cases.
                If UBound(tblNetworkAdapter) <= 0 Then
                    MessageBox.Show(Me, "設定を保存しました。" & vbCrLf & "有効なネットワークがないので" & vbCrLf & "シンクロ君クライアントを終了します。", "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                NotifyIcon1.Dispose()
                Me.Close()
                Me.Dispose()
                Exit Sub
            End If
            ' A saved configuration that leaves UBound of tblNetworkAdapter at 0 or below ends the
            ' application, because TimerTransmit_Tick would refuse every cycle.
            If UBound(tblNetworkAdapter) <= 0 Then
                MessageBox.Show(Me, "設定を保存しました。" & vbCrLf & "有効なネットワークがないので" & vbCrLf & "シンクロ君クライアントを終了します。", "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Information)
                NotifyIcon1.Dispose()
                Me.Close()
                Me.Dispose()
                Exit Sub
            End If
            ' The globals are refreshed from the saved configuration before they are checked,
            ' because the emptiness test and checkFtpUri read strAdrSend, strAdrRcv and the
            ' intervals.
            config読出し()             '関連する大域変数を更新

            ' This return happens with the timer already disabled, so no automatic sending resumes
            ' until settings are changed again.
            If strAdrSend.Length = 0 Or strAdrRcv.Length = 0 Then
                Exit Sub
            End If
            Dim bRet As Boolean
            bRet = getIPEnabledNetworkAdapter(curNetworkAdapter)
            Dim ret As Integer = checkFtpUri()

            Select Case ret
                ' This block has the same decision table as FTP送信テスト. Failure branches reload the
                ' configuration and return, leaving the transmit timer stopped.
                Case 1
                    If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "自身から Ping 応答がありません。" & vbCrLf & "終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                        NotifyIcon1.Dispose()
                        Me.Close()
                        Me.Dispose()
                        Exit Sub
                    End If
                Case 2, 4
                    If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "送信先へアクセスできませんでした。" & vbCrLf & "シンクロ君クライアントを終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                        NotifyIcon1.Dispose()
                        Me.Close()
                        Me.Dispose()
                        Exit Sub
                    End If
                    config読出し()
                    Exit Sub
                Case 3, 5
                    If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "受信元へアクセスできませんでした。" & vbCrLf & "シンクロ君クライアントを終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                        NotifyIcon1.Dispose()
                        Me.Close()
                        Me.Dispose()
                        Exit Sub
                    End If
                    config読出し()
                    Exit Sub
            End Select
            ' The power-down here follows the same rule as FTP送信テスト: only intSentaku equal to 1.
            If intSentaku = 1 Then
                SwitchNetworkInterface(curNetworkName, False)
            End If
            dispBaloonWindow("ＦＴＰ送信テストは正常終了しました。", 0)

        Else    '　　.Not OK 押されたらキャンセル
            ' On Cancel with no usable adapter, the handler returns quietly and the timer stays
            ' stopped.
            If UBound(tblNetworkAdapter) <= 0 Then
                Exit Sub
            End If
            ' The end flag is cleared on Cancel, so a value left over from the dialog does not
            ' close the application on a later OK check.
            bSystemEndFlg = False
            Dim ret As Integer = checkFtpUri()
            Cursor.Current = System.Windows.Forms.Cursors.Default
            Select Case ret
                Case 1
                    ' Unlike the other paths, a loopback failure after Cancel closes the
                    ' application without asking.
                    MessageBox.Show(Me, "自身から Ping 応答がありません。" & vbCrLf & "シンクロ君クライアントを終了します。", "ＦＴＰ送信テスト", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    NotifyIcon1.Dispose()
                    Me.Close()
                    Me.Dispose()
                Case 2, 4
                    If System.Windows.Forms.DialogResult.Yes = MessageBox.Show("「送信先」へのアクセスが出来ませんでした。" & vbCrLf & "シンクロ君クライアントを終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                        NotifyIcon1.Dispose()
                        Me.Close()
                        Me.Dispose()
                        Exit Sub
                    End If
                    config読出し()
                    Exit Sub
                Case 3, 5
                    If Windows.Forms.DialogResult.Yes = MessageBox.Show(Me, "「受信元」へのアクセスが出来ませんでした。" & vbCrLf & "シンクロ君クライアントを終了しますか？", "ＦＴＰ送信テスト", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                        NotifyIcon1.Dispose()
                        Me.Close()
                        Me.Dispose()
                        Exit Sub
                    End If
                    config読出し()
                    Exit Sub
            End Select
        End If
        ' The interval is re-read here because config読出し on the OK path may have changed it.
        TimerTransmit.Interval = intFtpTxInterval
        TimerTransmit.Enabled = True

    End Sub
    ''' <summary>
    ''' This reads the appSettings keys into shared globals. TxInterval is in minutes and is
    ''' multiplied by 60000; RetryInterval is in seconds and is multiplied by 1000, and the ping
    ''' retry interval copies it. The ping targets are derived from the FTP addresses through
    ''' getPingIPadr, and only when an address is non-empty. A missing key makes Item return
    ''' Nothing, so reading Value throws.
    ''' </summary>
    Public Sub config読出し()
        intSentaku = CInt(config.AppSettings.Settings.Item("NetworkSentaku").Value) '無線、有線の対象を選択する
        curNetworkName = config.AppSettings.Settings.Item("NetworkName").Value
        curNetworkAdapter = config.AppSettings.Settings.Item("NetworkAdapter").Value
        strAdrSend = config.AppSettings.Settings.Item("AdrSend").Value
        If strAdrSend.Length > 0 Then
            strAdrPing = getPingIPadr(strAdrSend)
        Else
            strAdrPing = String.Empty
        End If
        strAdrRcv = config.AppSettings.Settings.Item("AdrRcv").Value
        If strAdrRcv.Length > 0 Then
            strJusinAdrPing = getPingIPadr(strAdrRcv)
        Else
            strJusinAdrPing = String.Empty
        End If
        strFtpTxInterval = config.AppSettings.Settings.Item("TxInterval").Value
        ' Val reads the leading number and gives 0 for text that is not numeric. For example,
        ' "1.5" gives 90000 ms, and "abc" gives 0, which Form1_Load then replaces with 600000 on
        ' the power-down path.
        intFtpTxInterval = CInt(Val(strFtpTxInterval) * 60000)    '分
        strFtpRetryInterval = config.AppSettings.Settings.Item("RetryInterval").Value
        ' For example, "30" gives 30000 ms. This value sets the ping retry period, the adapter
        ' wait limit and the delay before the next cycle after retries run out.
        intFtpRetryInterval = CInt(Val(strFtpRetryInterval) * 1000)   '秒
        intPingInterval = intFtpRetryInterval
        FtpUserName = config.AppSettings.Settings.Item("FtpUser").Value
        FtpPassword = config.AppSettings.Settings.Item("FtpPass").Value
    End Sub
    ''' <summary>
    ''' This runs the connectivity checks in a fixed order and returns at the first failure: ping
    ''' the send host, ping the receive host, upload a test file to the send server, then to the
    ''' receive server. A failed remote ping is followed by a loopback ping to tell a broken local
    ''' network stack (code 1) apart from an unreachable server (code 2 or 3). Each failure is
    ''' logged and shown in a balloon before returning.
    ''' </summary>
    Public Function checkFtpUri() As Integer

        Dim bRet As Boolean
        Dim logMsg As String = String.Empty
        Dim fs As FileStream = Nothing
        bRet = SyncroPingExec(strAdrPing)
        If bRet = False Then
            ' Loopback success means this machine's stack works, so the fault is reported against
            ' the remote address instead of code 1.
            bRet = SyncroPingExec("127.0.0.1")
            If bRet = True Then
                logMsg = "サーバー送信先への PING がＮＧ。IPアドレス = " & strAdrPing
                logput(logMsg)
                dispBaloonWindow("サーバー送信先への PING が通りませんでした。", 2)
                Return 2
            Else
                logput(errMsgLoopbackPingLog)
                dispBaloonWindow(errMsgLoopbackPingBloon, 2)
                Return 1
            End If
        End If
        bRet = SyncroPingExec(strJusinAdrPing)
        If bRet = False Then
            bRet = SyncroPingExec("127.0.0.1")   ' loop back
            If bRet = True Then
                logMsg = "サーバー受信元への PING がＮＧ。IPアドレス = " & strJusinAdrPing
                logput(logMsg)
                dispBaloonWindow("サーバー受信元への PING が通りませんでした。", 2)
                Return 3
            Else
                logput(errMsgLoopbackPingLog)
                dispBaloonWindow(errMsgLoopbackPingBloon, 2)
                Return 1
            End If
        End If

        ' A single empty file, FTPtest.txt in myWorkPlace, is created once and reused for both
        ' upload tests.
        Dim upFile As String = myWorkPlace & "\FTPtest.txt"

        If System.IO.File.Exists(upFile) = True Then
        Else
            fs = System.IO.File.Create(upFile)
            fs.Close()
        End If

        ' The second argument selects the target: 0 uses strAdrSend and 1 uses strAdrRcv. This is
        ' why codes 4 and 5 map to the two sides.
        bRet = testFTPtx(upFile, 0)
        If bRet = False Then
            logput("（FTP送信テスト）送信先へのアクセスがＮＧ！")
            dispBaloonWindow(errMsgTxBaloon, 2)
            Return 4
        End If
        bRet = testFTPtx(upFile, 1)
        If bRet = False Then
            logput("（FTP送信テスト）受信元へのアクセスがＮＧ！")
            dispBaloonWindow(strRcvErrMsg, 2)
            Return 5
        End If
        Return 0
    End Function
    ''' <summary>
    ''' This uploads pUpfile as FTPtest.txt to the chosen server root and then deletes it again. It
    ''' returns False if the upload throws or the reply code is 421 or above. Failures during the
    ''' delete step are ignored, so an upload that worked still counts as success. Each request uses
    ''' passive binary mode with KeepAlive off, so every command opens its own control connection.
    ''' </summary>
    Private Function testFTPtx(ByRef pUpfile As String, pAdrID As Integer) As Boolean
        Dim ftpRequest As Net.FtpWebRequest
        Dim ftpResponse As Net.FtpWebResponse
        Dim ftpUri As Uri = Nothing

        ftpRequest = Nothing
        ftpResponse = Nothing

        If pAdrID = 0 Then
            ftpUri = New Uri("ftp://" & strAdrSend & "/" & "FTPtest.txt")
        Else
            ftpUri = New Uri("ftp://" & strAdrRcv & "/" & "FTPtest.txt")
        End If
        '送信テスト
        Try
            ftpRequest = System.Net.WebRequest.Create(ftpUri)
            ftpRequest.Credentials = New Net.NetworkCredential(FtpUserName, FtpPassword)
            ftpRequest.Method = "STOR"
            ftpRequest.KeepAlive = False
            ftpRequest.UsePassive = True
            ftpRequest.UseBinary = True

            Dim b() As Byte
            Dim bStream As System.IO.Stream = ftpRequest.GetRequestStream()
            'FileStreamの作成
            Dim fs As New System.IO.FileStream( _
                pUpfile, _
                System.IO.FileMode.Open, _
                System.IO.FileAccess.Read)
            ' The copy uses a 1024-byte buffer and stops when Read returns 0. An empty test file
            ' therefore sends zero bytes and only checks that STOR is accepted.
            ReDim b(1023)
            Do
                Dim l As Integer = fs.Read(b, 0, b.Length)
                If l = 0 Then Exit Do
                bStream.Write(b, 0, l)
            Loop
            fs.Close()
            bStream.Close()
            ftpResponse = ftpRequest.GetResponse()
            ' The numeric code is taken from the first three characters of the reply text. For
            ' example, "226 Transfer complete" gives 226. The value is stored in the shared
            ' intTXResponceCode.
            intTXResponceCode = CInt(ftpResponse.StatusDescription.Substring(0, 3))
            ftpResponse.Close()
            ' Codes from 421 upward are treated as failure even when GetResponse returned
            ' normally.
            If intTXResponceCode >= 421 Then
                Return False
            End If
            If pAdrID = 0 Then
                logput("（FTP送信テスト）送信先へのFTP送信テストに成功しました。")
            Else
                logput("（FTP送信テスト）受信元へのFTP送信テストに成功しました。")
            End If

        Catch ex As Exception
            If ftpResponse IsNot Nothing Then
                ftpResponse.Close()
            End If
            Return False
        End Try
        ' This removes the probe file so the server directory does not collect test uploads. A
        ' failure here does not change the result.
        Try ' delete txTest
            ftpRequest = System.Net.WebRequest.Create(ftpUri)
            ftpRequest.Credentials = New Net.NetworkCredential(FtpUserName, FtpPassword)
            ftpRequest.Method = "DELE"
            ftpRequest.KeepAlive = False
            ftpRequest.UsePassive = True
            ftpRequest.UseBinary = True

            ftpResponse = ftpRequest.GetResponse()
            ftpResponse.Close()
            If ftpResponse.StatusDescription.IndexOf("250") >= 0 Then
            End If
        Catch ex As Exception
            If ftpResponse IsNot Nothing Then
                ftpResponse.Close()
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Manual send reuses the automatic cycle. It sets manualTxMode, which changes the CSV name
    ''' suffix and the failure handling, and reschedules TimerTransmit to fire after 100 ms.
    ''' SendFromCalvoLin also arrives here, so busy and adapter checks apply to remote requests too.
    ''' </summary>
    Private Sub 手動送信ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 手動送信ToolStripMenuItem.Click
        If bBusyFlag Then
            dispBaloonWindow("ビジーなためキャンセルしました。", 1)
            Exit Sub
        End If
        If UBound(tblNetworkAdapter) <= 0 Then
            dispBaloonWindow("有効なネットワークがないのでキャンセルしました。", 2)
            Exit Sub
        End If
        manualTxMode = True
        logput("手動送信メニューが押されました。")
        ' Disabling before changing the interval restarts the countdown from 100 ms instead of
        ' waiting out the rest of the normal interval.
        TimerTransmit.Enabled = False
        TimerTransmit.Interval = 100 ' mS, immediately execute
        TimerTransmit.Enabled = True
    End Sub
    ''' <summary>
    ''' Any close request, including Close called from this class's own code, only hides the window.
    ''' The process ends only after the form is disposed or Application.Exit is called.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = True
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' This is one transmit cycle, run on the form thread. It marks the cycle busy, powers the
    ''' adapter up on the power-down path, arms the ping retry timer and pings the send host. On
    ''' success it runs the send thread and waits for it, then starts the receive thread without
    ''' waiting. If the first ping fails, TimerTransmit is stopped and PingIntevalTimer_Tick carries
    ''' on the cycle.
    ''' </summary>
    Private Sub TimerTransmit_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerTransmit.Tick
        Dim bRet As Boolean
        Dim currentTime As DateTime = DateTime.Now
        logput("FTP送信開始ディレータイマー・タイムアウト" & currentTime.ToString)
        ' With no usable adapter the tick does nothing. bBusyFlag stays as it was, and the timer
        ' keeps its interval.
        If UBound(tblNetworkAdapter) <= 0 Then
            Exit Sub
        End If
        ' The busy flag blocks the settings menu and manual send until a later step clears it.
        ' That happens in ThreadFTP送信 on no data or failure, in ThreadFTP受信 at every exit, or when
        ' ping retries run out.
        bBusyFlag = True
        ' A manual tick runs at 100 ms. The interval is set back to the normal value here so the
        ' next automatic cycle is a full interval away.
        If manualTxMode Then
            TimerTransmit.Enabled = False
            TimerTransmit.Interval = intFtpTxInterval
            TimerTransmit.Enabled = True
        End If
        If intSentaku > 0 Then    '　無線ネットワークの場合
            enableNetworkAdapter()  '　ネットワーク接続開始
            ' The retry counter is reset on every cycle, so each cycle gets the full retry budget.
            iPingRetryCnt = intPingRetryMax
            ' The retry timer is armed before the first ping. A failed ping therefore needs no
            ' extra code: the timer's own tick performs the retries.
            PingIntevalTimer.Interval = intFtpRetryInterval
            PingIntevalTimer.Enabled = True
            bRet = SyncroPingExec(strAdrPing)
            If bRet = True Then
                PingIntevalTimer.Enabled = False
                'FTP送信・受信スレッド起動
                Dim thread1 As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadFTP送信))
                thread1.Start()
                ' Join makes the form thread wait for the upload, so bRetFTP送信 is final when it is
                ' read below. The receive thread that follows is not joined and finishes the cycle
                ' on its own.
                thread1.Join()
                ' An automatic cycle with a failed upload does nothing more here. ThreadFTP送信 has
                ' already cleared the busy flag, and TimerTransmit keeps ticking at its normal
                ' interval.
                If bRetFTP送信 = True Then
                    Dim thread2 As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadFTP受信))
                    thread2.Start()

                ElseIf manualTxMode = True Then
                    manualTxMode = False
                    bBusyFlag = False
                    TimerTransmit.Enabled = False
                    TimerTransmit.Interval = intFtpTxInterval
                    TimerTransmit.Enabled = True
                    dispBaloonWindow("手動送信に失敗しました。", 2)
                    logput("手動送信に失敗しました。")
                    Exit Sub
                End If
            Else
                ' Regular ticks are suspended while PingIntevalTimer retries.
                ' PingIntevalTimer_Tick enables TimerTransmit again, either with the normal
                ' interval after a successful ping or with the retry interval once retries run
                ' out.
                TimerTransmit.Enabled = False
            End If
        Else                      '有線ネットワークの場合
            ' The wired path is the same sequence without enableNetworkAdapter, and it never
            ' powers an adapter down.
            iPingRetryCnt = intPingRetryMax
            PingIntevalTimer.Interval = intFtpRetryInterval
            PingIntevalTimer.Enabled = True
            bRet = SyncroPingExec(strAdrPing)
            If bRet = True Then
                PingIntevalTimer.Enabled = False
                Dim thread1 As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadFTP送信))
                thread1.Start()
                thread1.Join()
                If bRetFTP送信 = True Then  'FTP送信成功の場合
                    Dim thread2 As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadFTP受信))
                    thread2.Start()
                ElseIf manualTxMode = True Then
                    manualTxMode = False
                    bBusyFlag = False
                    TimerTransmit.Enabled = False
                    TimerTransmit.Interval = intFtpTxInterval
                    TimerTransmit.Enabled = True
                    dispBaloonWindow("手動送信に失敗しました。", 2)
                    logput("手動送信に失敗しました。")
                    Exit Sub
                End If
            Else
                TimerTransmit.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' This sends one synchronous ping with the default five-second timeout of Ping.Send. It
    ''' returns True only for IPStatus.Success. Any other status, or an exception such as an empty
    ''' or unresolvable host name, is logged with the reason and shown as an error balloon, and the
    ''' method returns False.
    ''' </summary>
    Private Function SyncroPingExec(ByVal pPingAdr As String) As Boolean
        Dim isUp As Boolean = False
        Dim Ping1 As New Ping

        Try
            Dim reply As PingReply = Ping1.Send(pPingAdr)
            If reply.Status = IPStatus.Success Then
                isUp = True
            Else
                logput(strPingErrMsg & reply.Status.ToString)
                dispBaloonWindow(errMsgPingToServer, 2)
            End If
            Ping1.Dispose()
        Catch ex As Exception
            Dim logMsg As String = strPingErrMsg & ex.Message
            logput(logMsg)
            dispBaloonWindow(errMsgPingToServer, 2)
        End Try
        Return isUp
    End Function
    ''' <summary>
    ''' Each tick spends one retry. While retries remain, the timer is re-armed and the send host is
    ''' pinged again. Success reschedules TimerTransmit and runs the same send-then-receive sequence
    ''' as TimerTransmit_Tick. When the count reaches 0 the cycle is abandoned: busy is cleared, the
    ''' VPN script runs if present, and the next transmit is scheduled after the retry interval. For
    ''' example, with intPingRetryMax at 3, the ticks count down 2, 1 and 0, giving two retries
    ''' after the first ping.
    ''' </summary>
    Private Sub PingIntevalTimer_Tick(sender As Object, e As EventArgs) Handles PingIntevalTimer.Tick
        PingIntevalTimer.Enabled = False
        iPingRetryCnt -= 1
        If iPingRetryCnt > 0 Then
            ' Re-arming before the ping keeps the retry period, even though Send can block for up
            ' to its timeout.
            PingIntevalTimer.Enabled = True
            Dim bRet As Boolean = SyncroPingExec(strAdrPing)
            If bRet = True Then
                PingIntevalTimer.Enabled = False
                'FTP送信・受信スレッド起動
                TimerTransmit.Enabled = False    '　ingの場合にTimerTransmit_Tickから呼ばれた場合のため
                ' TimerTransmit is reset here because it was disabled when the first ping failed.
                ' It resumes the normal schedule from now.
                TimerTransmit.Interval = intFtpTxInterval
                TimerTransmit.Enabled = True   'ping retry中なので Tick は発生しない。

                Dim thread1 As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadFTP送信))
                thread1.Start()
                thread1.Join()
                If bRetFTP送信 = True Then  'FTP送信成功の場合（無線の断は受信スレッドの終わりで行う）
                    Dim thread2 As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadFTP受信))
                    thread2.Start()
                ElseIf manualTxMode = True Then
                    manualTxMode = False
                    bBusyFlag = False
                    TimerTransmit.Enabled = False
                    TimerTransmit.Interval = intFtpTxInterval
                    TimerTransmit.Enabled = True
                    dispBaloonWindow("手動送信に失敗しました。", 2)
                    logput("手動送信に失敗しました。")
                    Exit Sub
                End If
            End If
        Else
            ' Busy is cleared before the manual-mode check so both outcomes leave the menus
            ' usable.
            bBusyFlag = False
            VPN再接続()
            If manualTxMode = True Then
                manualTxMode = False
                TimerTransmit.Enabled = False
                TimerTransmit.Interval = intFtpTxInterval
                TimerTransmit.Enabled = True
                dispBaloonWindow(" Pingリトライ終了、手動送信に失敗しました。", 2)
                logput("手動送信に失敗しました。")
                Exit Sub
            End If
            ' The retry interval, not the transmit interval, becomes the next TimerTransmit
            ' period. For example, with RetryInterval "30" the next full attempt starts 30 seconds
            ' later.
            dispBaloonWindow(strFtpRetryInterval & "秒後リトライします。", 2)
            ' On the power-down path the adapter that enableNetworkAdapter switched on is switched
            ' off again until the next attempt.
            If intSentaku > 0 Then
                SwitchNetworkInterface(curNetworkName, False)
            End If
            TimerTransmit.Enabled = False
            TimerTransmit.Interval = intFtpRetryInterval
            TimerTransmit.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The handler only stops its own timer; it starts no other work.
    ''' </summary>
    Private Sub TimerRetry_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRetry.Tick

        TimerRetry.Enabled = False

    End Sub

    ''' <summary>
    ''' This is a completion handler in the shape of Ping.SendAsync. It stops the retry timer, then
    ''' logs a cancellation or an error and shows a balloon for errors. A completed reply, whether
    ''' successful or not, triggers no further action.
    ''' </summary>
    Private Sub Ping_PingCompleted(ByVal sender As Object, _
      ByVal e As System.Net.NetworkInformation.PingCompletedEventArgs)
        PingIntevalTimer.Enabled = False
        ' If the operation was canceled, log it.
        If (e.Cancelled) Then
            logput("Pingがキャンセルされました")
            Exit Sub
        End If
        ' If the operation failed, log it and notify the user.
        If (Not (e.Error Is Nothing)) Then
            Dim logMsg As String = strPingErrMsg & e.Error.Message
            logput(logMsg)
            dispBaloonWindow(errMsgPingToServer, 2)
            Exit Sub
        End If

        If e.Reply.Status = IPStatus.Success Then
        Else
        End If

    End Sub

    ''' <summary>
    ''' This builds the outgoing CSV. It locates the database path through the ConnectMdb connection
    ''' string in the separate configuration file strteraConfig, opens the database, and stamps
    ''' dtTxDateTime, which later names the file and is written back as 送信日時. It then selects the
    ''' rows to send into txData.csv and renames that file to the transfer name. It returns 0 when
    ''' nothing can be sent (database not opened, no file number, or no table), and otherwise a
    ''' positive value. Zero rows still produce an empty CSV and return 1, so an empty file is
    ''' zipped and uploaded.
    ''' </summary>
    Private Function 送信データ取得() As Integer
        Dim bRet As Boolean
        Dim ret As Integer
        Dim outputFile As String = String.Empty
        Dim logMsg As String = String.Empty
        Dim fs As FileStream = Nothing
        Dim txDay As String

        'Get the connection string via the System.Configuration object
        Dim appConfig As System.Configuration.Configuration
        Dim appMap As System.Configuration.ExeConfigurationFileMap
        Dim connAppName As System.Configuration.ConnectionStringSettings

        Dim intSyori As Integer = 0
        'ファイルマップを作成

        appMap = New System.Configuration.ExeConfigurationFileMap
        ' OpenMappedExeConfiguration reads the other application's configuration file, not this
        ' program's own settings.
        appMap.ExeConfigFilename = strteraConfig
        ' appConfigの設定項目にアクセスします。

        appConfig = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration( _
                    appMap, System.Configuration.ConfigurationUserLevel.None)

        connAppName = appConfig.ConnectionStrings.ConnectionStrings("ConnectMdb") ' as per app.config
        Dim myConBuilder As New OleDbConnectionStringBuilder(connAppName.ConnectionString)
        ' Only the Data Source part of the connection string is used; clsOperateMDB is given that
        ' path and builds its own connection.
        dataSourceMDB = myConBuilder.DataSource
        '当日投票システムＭＤＢをOpenする。
        clsMDB = New clsOperateMDB
        bRet = clsMDB.OpenConnection(dataSourceMDB)
        If bRet = False Then
            logMsg = "当日投票システムＭＤＢが見つかりません。"
            logput(logMsg)
            dispBaloonWindow(logMsg, 2)
            Return intSyori
        End If
        ' One timestamp is taken per cycle, so the CSV name and the 送信日時 written by 送信日時書込 carry
        ' the same value.
        dtTxDateTime = System.DateTime.Now

        outputFile = myWorkPlace & "\txData.csv"

        ' The file is created if missing so the rename below always has a source. FileOpen in
        ' Output mode truncates it anyway.
        If System.IO.File.Exists(outputFile) = False Then
            fs = System.IO.File.Create(outputFile)
            fs.Close()
        End If
        ' FreeFile returns the next unused file number for the VB file I/O functions. That number,
        ' not a stream, is what BackupToFile_ADO_NET writes to.
        Dim file_num As Integer = FreeFile()
        If file_num > 0 Then
            FileOpen(file_num, outputFile, OpenMode.Output)
        Else
            logMsg = "送信データファイル作成に失敗しました。" & outputFile
            logput(logMsg)
            Return intSyori
        End If


        ' strVotingDay is read by all four SELECTs below after this call returns.
        Call 執行日取得()
        ' txDay is today in the current culture's short date pattern. It is compared with the
        ' cancellation time formatted by Jet's Format function.
        txDay = dtTxDateTime.ToString("d")
        ' The four SELECTs, joined by UNION so that duplicate rows are removed, pick rows for the
        ' voting day: state '7' never sent; state '7' changed after its last send; rows cancelled
        ' today and changed after their last send; and rows cancelled today never sent but
        ' changed. The key ordering keeps the CSV in a stable order.
        MySql = "SELECT * FROM 投票情報 WHERE 執行日 = #" & strVotingDay & "#"
        MySql = MySql & " AND 投票状態 = '7' AND 送信日時 IS NULL"
        MySql = MySql & " UNION "
        MySql = MySql + "SELECT * FROM 投票情報 WHERE 執行日 = #" & strVotingDay & "#"
        MySql = MySql & " AND 投票状態 = '7'"
        MySql = MySql & " AND ((送信日時 IS NOT NULL AND 変更日時 IS NOT NULL) AND (変更日時 > 送信日時))"
        MySql = MySql & " UNION "
        MySql = MySql + "SELECT * FROM 投票情報 WHERE 執行日 = #" & strVotingDay & "#"
        MySql = MySql + " AND Format(取消日時,""yyyy/mm/dd"") = #" & txDay & "#"
        MySql = MySql & " AND ((送信日時 IS NOT NULL AND 変更日時 IS NOT NULL) AND (変更日時 > 送信日時))"
        MySql = MySql & " UNION "
        MySql = MySql + "SELECT * FROM 投票情報 WHERE 執行日 = #" & strVotingDay & "#"
        MySql = MySql + " AND Format(取消日時,""yyyy/mm/dd"") = #" & txDay & "#"
        MySql = MySql & " AND 送信日時 IS NULL AND 変更日時 IS NOT NULL"
        MySql = MySql & " ORDER BY 個人番号, 名簿区分, 執行日, 選挙ID, 処理ID;"
        mDataTable = clsMDB.GetData(MySql)

        If mDataTable IsNot Nothing Then
            logput("送信データ取得: 件数 = " & CStr(mDataTable.Rows.Count))
            If mDataTable.Rows.Count > 0 Then

                ' The table and the open file number are handed over together. Both outcomes below
                ' rename the file; the only difference is that a non-positive result is replaced
                ' by 1.
                ret = instScmTransmit.BackupToFile_ADO_NET(mDataTable, file_num)
                If ret > 0 Then
                    If manualTxMode = False Then
                        ' The name is TouhyokuCode, then strVotingDay, then the timestamp as
                        ' yyyyMMddHHmmss, then 0 for automatic or 1 for manual. Slashes, spaces
                        ' and colons are then removed, so a voting day written with slashes
                        ' contributes only its digits.
                        CsvFileName = TouhyokuCode & strVotingDay & dtTxDateTime.ToString("yyyyMMddHHmmss") & "0"
                    Else
                        CsvFileName = TouhyokuCode & strVotingDay & dtTxDateTime.ToString("yyyyMMddHHmmss") & "1"
                    End If
                    CsvFileName = CsvFileName.Replace("/", "").Replace(" ", "").Replace(":", "")
                    CsvFileName = CsvFileName & ".csv"
                    ' Renaming away from txData.csv lets the next cycle start from a fresh working
                    ' file. The receive side deletes any CSV left in myWorkPlace.
                    System.IO.File.Move(outputFile, myWorkPlace & "\" & CsvFileName)
                Else
                    If manualTxMode = True Then
                        CsvFileName = TouhyokuCode & strVotingDay & dtTxDateTime.ToString("yyyyMMddHHmmss") & "1"
                    Else
                        CsvFileName = TouhyokuCode & strVotingDay & dtTxDateTime.ToString("yyyyMMddHHmmss") & "0"
                    End If
                    CsvFileName = CsvFileName.Replace("/", "").Replace(" ", "").Replace(":", "")
                    CsvFileName = CsvFileName & ".csv"
                    System.IO.File.Move(outputFile, myWorkPlace & "\" & CsvFileName)
                    ret = 1  ' 送信データ取得: 件数=0 なら送信フェーズへ行く
                End If
            Else
                ' With zero rows the backup routine is not called, so the file number is closed
                ' here before the move.
                FileClose(file_num)
                If manualTxMode = True Then
                    CsvFileName = TouhyokuCode & strVotingDay & dtTxDateTime.ToString("yyyyMMddHHmmss") & "1"
                Else
                    CsvFileName = TouhyokuCode & strVotingDay & dtTxDateTime.ToString("yyyyMMddHHmmss") & "0"
                End If
                CsvFileName = CsvFileName.Replace("/", "").Replace(" ", "").Replace(":", "")
                CsvFileName = CsvFileName & ".csv"
                System.IO.File.Move(outputFile, myWorkPlace & "\" & CsvFileName)
                ret = 1  ' 送信データ取得: 件数=0 なら送信フェーズへ行く
            End If
            ' The database wrapper is disposed on every path that got a table. The result passed
            ' up is what decides whether ThreadFTP送信 continues.
            clsMDB.Dispose()
            intSyori = ret
        Else
            ' With no table, nothing is sent: txData.csv is closed and left under its working
            ' name, and 0 is returned.
            FileClose(file_num)
            clsMDB.Dispose()
        End If

        Return intSyori
    End Function
    ''' <summary>
    ''' This turns a date into a Jet literal for a WHERE clause. DateTime.MinValue becomes the text
    ''' NULL only when bolMinValueNull is True; otherwise the value is wrapped in # marks with a
    ''' four-digit year, month and day separated by slashes.
    ''' </summary>
    Public Function GetSqlDayValue(ByRef datDate As DateTime, ByRef bolMinValueNull As Boolean) As String
        If (datDate = DateTime.MinValue) And bolMinValueNull Then
            Return "NULL"
        End If
        Return "#" & ToGG(datDate, GGDATE_SLASH) & "#"
    End Function
    ''' <summary>
    ''' This tries the Gregorian format provider first and the Japanese-era provider second, and
    ''' returns True on the first parse that succeeds. Parse throws before assigning, so datDate
    ''' keeps its incoming value when both attempts fail.
    ''' </summary>
    Public Function TryParseDate(ByRef strDate As String, ByRef datDate As DateTime) As Boolean
        Dim bolReturn As Boolean = False
        '西暦
        Try
            datDate = DateTime.Parse(strDate, ScmCommon.FormatGG)
            bolReturn = True
        Catch ex As Exception
        End Try
        '和暦
        If Not bolReturn Then
            Try
                datDate = DateTime.Parse(strDate, ScmCommon.FormatJP)
                bolReturn = True
            Catch ex As Exception
            End Try
        End If
        Return bolReturn
    End Function
    ''' <summary>
    ''' This packs one file into a password-protected zip with Shift-JIS entry names. The entry name
    ''' is the text after the last backslash, so a path without any backslash makes Substring throw,
    ''' and the method logs and returns False. The whole file is read into memory and added as a
    ''' single entry. True is returned only when Save finished without an exception.
    ''' </summary>
    Public Function Zip圧縮(ByVal pPathFile As String, ByVal pPathZip As String, ByVal pPass As String) As Boolean
        Dim idx As Integer = 0
        Dim len As Integer = 0
        Dim ZipDir As String = String.Empty
        Dim EntryName As String = String.Empty
        Dim RetFlg As Boolean = False
        Try
            idx = pPathFile.LastIndexOf("\")
            ZipDir = pPathFile.Substring(0, idx)
            EntryName = pPathFile.Substring(idx + 1)

            Using CsvToZip As New ZipFile(System.Text.Encoding.GetEncoding("shift-jis"))
                ' ファイル名のエンコーディングはShift-JISとする...(1)
                CsvToZip.AlternateEncodingUsage = ZipOption.AsNecessary

                CsvToZip.CompressionLevel = Ionic.Zlib.CompressionLevel.BestCompression
                CsvToZip.UseZip64WhenSaving = Zip64Option.AsNecessary
                ' With Skip, an entry that fails during save is dropped instead of aborting Save,
                ' so Save can succeed with that entry missing.
                CsvToZip.ZipErrorAction = ZipErrorAction.Skip

                CsvToZip.Password = pPass
                CsvToZip.ParallelDeflateThreshold = -1  '多重圧縮の阻害

                Dim buf() As Byte
                Dim fs As New System.IO.FileStream(pPathFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' A zero-length file gives an empty array through ReDim buf(-1), so an empty CSV
                ' becomes an archive with one empty entry.
                len = fs.Length
                ReDim buf(len - 1)
                idx = fs.Read(buf, 0, len)
                fs.Close()

                CsvToZip.AddEntry(EntryName, buf)

                ' zipファイルを保存する...(2)
                CsvToZip.Save(pPathZip)

            End Using
            RetFlg = True
        Catch ex As Exception
            logput("ＺＩＰファイル作成に失敗しました。" & EntryName & " " & ex.Message)
        End Try
        Return RetFlg
    End Function
    ''' <summary>
    ''' This unpacks the downloaded archive named by DwnFullFileName into the application directory,
    ''' not myWorkPlace, overwriting files silently. Folder paths inside the archive are dropped. An
    ''' archive with no entries is logged and gives False. Any read, password or extraction error is
    ''' logged and also gives False.
    ''' </summary>
    Private Function Zip解凍() As Boolean
        Dim bRet As Boolean = False

        Try
            Dim strZipFile As String = DwnFullFileName
            Dim zipDir As String = My.Application.Info.DirectoryPath
            '---------------------------------------------------------------------------
            '解凍時上書オプションは、e.ExtractExistingFile (Ionic.Zip.ExtractExistingFileAction)に設定可
            '外部ツールで ＺＩＰファイルにパスワードを設定した場合、読めない。
            '---------------------------------------------------------------------------
            Dim options As ReadOptions = New ReadOptions
            ' Code page 932 is used for entry names, matching the Shift-JIS names written by
            ' Zip圧縮.
            options.Encoding = System.Text.Encoding.GetEncoding(932)
            options.StatusMessageWriter = System.Console.Out

            Using zip1 As ZipFile = ZipFile.Read(strZipFile, options)
                If Not zip1.Any Then
                    Dim msg As String = " Zip解凍: ZIPファイルが空でした。"
                    logput(msg)
                    Return False
                End If
                zip1.ExtractExistingFile = ExtractExistingFileAction.OverwriteSilently    '上書する
                ' The password is set on the opened archive before extraction, so every entry is
                ' decrypted with ZipPassword.
                zip1.Password = ZipPassword          'パスワード
                zip1.FlattenFoldersOnExtract = True          '全ファイルを解凍ディレクトリのカレント直下に置く
                ' 個別に取り出し処理を行う
                Dim ze As ZipEntry
                For Each ze In zip1
                    ze.Extract(zipDir)
                Next

            End Using
            bRet = True
        Catch ex As Exception
            Dim logMsg As String = "ＺＩＰファイル解凍に失敗しました。" & ex.Message
            logput(logMsg)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' This uploads myWorkPlace\ZipFileName to the root of the send server with STOR. A reply code
    ''' of 421 or above is raised as an exception so it takes the same cleanup path as network
    ''' errors. A manual send that succeeds shows a balloon and clears manualTxMode here. The result
    ''' is False on any failure.
    ''' </summary>
    Private Function FTP送信() As Boolean
        Dim strMsg As String
        Dim ftpUri As Uri = Nothing
        Dim ftpRequest As Net.FtpWebRequest = Nothing
        Dim ftpResponse As Net.FtpWebResponse = Nothing
        Dim bolReturn As Boolean = True
        Dim strFullPath As String = myWorkPlace & "\" & ZipFileName
        Dim fs As System.IO.FileStream = Nothing
        Try
            ftpUri = New Uri("ftp://" & strAdrSend & "/" & ZipFileName)
            ftpRequest = System.Net.WebRequest.Create(ftpUri)
            ftpRequest.Credentials = New Net.NetworkCredential(FtpUserName, FtpPassword)
            ftpRequest.Method = "STOR"
            ftpRequest.KeepAlive = False
            ftpRequest.UsePassive = True
            ftpRequest.UseBinary = True

            Dim b() As Byte
            Dim bStream As System.IO.Stream = ftpRequest.GetRequestStream()
            'FileStreamの作成
            fs = New System.IO.FileStream( _
                strFullPath, _
                System.IO.FileMode.Open, _
                System.IO.FileAccess.Read)
            ReDim b(1023)
            Do
                Dim l As Integer = fs.Read(b, 0, b.Length)
                If l = 0 Then Exit Do
                bStream.Write(b, 0, l)
            Loop
            fs.Close()
            bStream.Close()
            ftpResponse = ftpRequest.GetResponse()
            ' The first three characters of the reply text are the status code. For example, "226
            ' Transfer complete." gives 226.
            intTXResponceCode = CInt(ftpResponse.StatusDescription.Substring(0, 3))
            ftpResponse.Close()
            If intTXResponceCode >= 421 Then
                Throw New Exception("送信エラー")
            End If
            If manualTxMode = False Then
                logput("FTP送信に成功しました。" & ZipFileName)
            Else
                logput("手動送信に成功しました。" & ZipFileName)
                dispBaloonWindow("手動送信に成功しました。", 0)
                manualTxMode = False
            End If

        Catch ex As Exception
            bolReturn = False
            If fs IsNot Nothing Then
                fs.Close()
            End If
            If ftpRequest IsNot Nothing Then
                ' Abort releases the request's connection, since the upload did not complete
                ' normally.
                ftpRequest.Abort()
            End If
            If ftpResponse IsNot Nothing Then
                ftpResponse.Close()
            End If
            strMsg = "送信先へのアクセスがＮＧ。" & ZipFileName & " " & ex.Message
            logput(strMsg)
            dispBaloonWindow(errMsgTxBaloon, 2)
        End Try

        Return bolReturn
    End Function
    ''' <summary>
    ''' This runs on a worker thread: extract to CSV, zip, upload, write back the send time, then
    ''' delete the zip and archive the CSV into csvbackup. bRetFTP送信 is set False first and becomes
    ''' True only after a successful upload; the callers read it after Join. Busy is cleared here on
    ''' no data, zip failure and upload failure. After a successful upload it stays set for the
    ''' receive thread to clear.
    ''' </summary>
    Private Sub ThreadFTP送信()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        logput("FTP送信開始")
        Dim ret As Integer
        Dim bRet As Boolean
        bRetFTP送信 = False
        ret = 送信データ取得()
        ' A result of 0 means the database or working file was unavailable, not merely that there
        ' were no rows. Zero rows still return 1.
        If ret = 0 Then       ' 送信対象データなし
            bBusyFlag = False
            Cursor.Current = System.Windows.Forms.Cursors.Default
            logput("FTP送信: 送信データなし")
            Exit Sub
        End If
        ' The zip takes the CSV's base name. The counterpart's receive side therefore sees the
        ' same code, voting day, timestamp and mode digit in the zip name.
        Dim strFn As String = System.IO.Path.GetFileNameWithoutExtension(CsvFileName)
        ZipFileName = strFn & ".zip"

        strCSVFileName = myWorkPlace & "\" & CsvFileName
        strZIPFileName = myWorkPlace & "\" & ZipFileName
        bRet = Zip圧縮(strCSVFileName, strZIPFileName, ZipPassword)
        If bRet = False Then
            bBusyFlag = False
            Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If
        bRetFTP送信 = FTP送信()
        If bRetFTP送信 Then
            ' The send time is written only after the upload succeeded. Rows from a failed upload
            ' keep a NULL or older 送信日時 and are selected again next cycle.
            bRet = 送信日時書込()
            ' If the write-back fails, both the zip and the CSV stay in myWorkPlace, and the
            ' receive thread's cleanup later deletes them.
            If bRet = True Then
                System.IO.File.Delete(strZIPFileName)
                '2020/09 CSV ファイルはcsvbackupフォルダに移動
                Dim csvFolder As String = myWorkPlace & "\csvbackup\"

                If System.IO.Directory.Exists(csvFolder) Then

                Else
                    System.IO.Directory.CreateDirectory(csvFolder)
                End If
                Dim aName As String = csvFolder & CsvFileName
                ' The CSV is kept under its transfer name in csvbackup, which is created on first
                ' use.
                System.IO.File.Move(strCSVFileName, aName)

            End If
            logput("FTP送信: 送信成功")
        Else
            bBusyFlag = False       '送信失敗は受信しない
            ' On upload failure both local files are deleted. The rows are rebuilt from the
            ' database on the next cycle because their send time was not written.
            System.IO.File.Delete(strCSVFileName)
            System.IO.File.Delete(strZIPFileName)
            logput("FTP送信: 送信失敗")
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' This stamps 送信日時 with dtTxDateTime on every row that was sent. It runs one UPDATE per index
    ''' of IDNumberList and reads 名簿区分 and 選挙ID from parallel arrays at the same index, so those
    ''' arrays must be at least as long. The WHERE clause repeats the "never sent, or changed after
    ''' last send" rule, so rows already stamped and unchanged are not touched. The result is True
    ''' only if every statement ran; an empty list runs none and returns True.
    ''' </summary>
    Private Function 送信日時書込() As Boolean
        Dim rowsAffected As Integer = 0
        Dim recNum As Integer
        Dim cnsDB As clsOperateMDB = Nothing
        Dim Command As OleDbCommand
        Dim strMsg As String
        Dim sqlValtxDate As String
        Dim bRet As Boolean = False

        ' dtTxDateTime passes through GetSqlValue with the date-and-time type, which gives a #
        ' literal with both date and time, so the stamp keeps seconds.
        sqlValtxDate = GetSqlValue(dtTxDateTime, データ型enum.MDB日時型)

        cnsDB = Nothing
        Command = New OleDbCommand
        Try
            cnsDB = New clsOperateMDB
            cnsDB.OpenConnection(dataSourceMDB)

            Command.Connection = cnsDB.mConnection

            For recNum = 0 To UBound(IDNumberList)      '個人番号をキーに
                MySql = "UPDATE 投票情報 SET 送信日時 = " & sqlValtxDate
                MySql = MySql & " WHERE 個人番号 = " & CStr(IDNumberList(recNum)) & " AND 名簿区分 = '" & str名簿区分(recNum)
                ' strVotingDay is passed to a ByRef DateTime parameter, so VB converts the string
                ' for the call. A MinValue result would become NULL because the flag is True.
                MySql = MySql & "' AND 執行日 = " & GetSqlDayValue(strVotingDay, True)
                MySql = MySql & " AND 選挙ID = " & CStr(int選挙ID(recNum))
                MySql = MySql & " AND (送信日時 IS NULL OR ((送信日時 IS NOT NULL AND 変更日時 IS NOT NULL) AND (変更日時 > 送信日時)));"
                Command.CommandText = MySql
                rowsAffected = rowsAffected + Command.ExecuteNonQuery()
            Next
            bRet = True
            If cnsDB IsNot Nothing Then
                cnsDB.mConnection.Close()
            End If
            If Command IsNot Nothing Then
                Command.Dispose()
            End If
        Catch ex As Exception
            If cnsDB IsNot Nothing Then
                cnsDB.mConnection.Close()
            End If
            If Command IsNot Nothing Then
                Command.Dispose()
            End If
            strMsg = "送信日時書込みに失敗しました。" & ex.Message
            logput(strMsg)
            dispBaloonWindow(strMsg, 2)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' This turns a value into SQL literal text. DBNull becomes NULL; strings are quoted with
    ''' apostrophes doubled; numbers are passed through as text; dates become # literals in one of
    ''' three forms. An enum value that matches no case returns an empty string.
    ''' </summary>
    Private Function GetSqlValue( _
    ByVal objValue As Object, _
    Optional ByVal enmデータ型 As データ型enum = データ型enum.文字列型 _
  ) As String

        Dim strReturn As String = ""

        If IsDBNull(objValue) Then
            strReturn = "NULL"

        Else
            Select Case enmデータ型

                Case データ型enum.文字列型
                    strReturn = GetSqlStringValue(objValue.ToString())

                Case データ型enum.数値型
                    ' Numbers are not quoted, so the text returned by GetString is inserted as is.
                    ' A Nothing value gives String.Empty.
                    strReturn = GetString(objValue, String.Empty)

                Case データ型enum.日付型
                    ' GetDate maps values it cannot convert to MinValue, and GetSqlDateTimeValue
                    ' then writes NULL. The two Jet variants below do not test for MinValue.
                    strReturn = GetSqlDateTimeValue(GetDate(objValue, DateTime.MinValue))

                Case データ型enum.MDB日付型
                    strReturn = GetSqlDayValueJet(GetDate(objValue, DateTime.MinValue))

                Case データ型enum.MDB日時型
                    strReturn = GetSqlDateTimeValueJet(GetDate(objValue, DateTime.MinValue))

            End Select

        End If
        Return strReturn
    End Function
    ''' <summary>
    ''' This returns strNullValue for Nothing or DBNull and the value itself when it is already a
    ''' String. Any other type fails DirectCast and falls back to ToString; for example, the integer
    ''' 42 gives "42".
    ''' </summary>
    Private Function GetString( _
    ByRef objValue As Object, _
    ByRef strNullValue As String _
  ) As String
        Dim strReturn As String

        If Not objValue Is Nothing Then
            If IsDBNull(objValue) Then
                Return strNullValue
            End If

            Try
                strReturn = DirectCast(objValue, String)

            Catch ex As Exception
                strReturn = objValue.ToString()
            End Try
        Else
            Return strNullValue
        End If

        Return strReturn
    End Function
    ''' <summary>
    ''' Apostrophes are doubled so the value cannot end the quoted literal early. For example, it's
    ''' becomes 'it''s'. Nothing gives the text NULL.
    ''' </summary>
    Private Function GetSqlStringValue(ByVal strWord As String) As String
        If strWord Is Nothing Then
            Return "NULL"
        End If
        If strWord.IndexOf(Chr(39)) >= 0 Then
            strWord = strWord.Replace("'", "''")
        End If
        Return "'" & strWord & "'"

    End Function
    ''' <summary>
    ''' This gives date only, with no MinValue test, so a MinValue date is written as a literal
    ''' rather than NULL.
    ''' </summary>
    Private Function GetSqlDayValueJet(ByVal dat日付 As DateTime) As String

        Return "#" & ToGG(dat日付, GGDATE_SLASH) & "#"
    End Function
    ''' <summary>
    ''' This gives date and time to the second. Like the date-only variant, it has no MinValue test.
    ''' </summary>
    Private Function GetSqlDateTimeValueJet(ByVal dat日付 As DateTime) As String

        Return "#" & ToGG(dat日付, "yyyy/MM/dd HH:mm:ss") & "#"
    End Function
    ''' <summary>
    ''' This is the general date-and-time form: MinValue becomes NULL, and anything else becomes a #
    ''' literal with seconds.
    ''' </summary>
    Private Function GetSqlDateTimeValue(ByRef datDate As DateTime) As String
        If datDate = DateTime.MinValue Then
            Return "NULL"
        End If
        Return "#" & ToGG(datDate, "yyyy/MM/dd HH:mm:ss") & "#"
    End Function

    ''' <summary>
    ''' This returns datErrorValue for Nothing, DBNull, or anything CDate rejects. CDate accepts
    ''' Date values and strings in the current culture's formats.
    ''' </summary>
    Private Function GetDate( _
    ByRef objValue As Object, _
    ByRef datErrorValue As DateTime) As DateTime

        Dim datReturn As DateTime

        If Not objValue Is Nothing Then
            If IsDBNull(objValue) Then
                Return datErrorValue
            End If

            Try
                datReturn = CDate(objValue)

            Catch ex As Exception
                datReturn = datErrorValue
            End Try
        Else
            Return datErrorValue
        End If

        Return datReturn
    End Function
    ''' <summary>
    ''' DateTime values are formatted directly with the Gregorian provider. Strings are first parsed
    ''' through TryParseDate, so Japanese-era text can be converted to a Western literal. Any other
    ''' type, or a string that parses under neither provider, is returned through ToString
    ''' unchanged. A Nothing argument makes GetType throw.
    ''' </summary>
    Private Function ToGG(ByVal objDate As Object, ByRef strFormat As String) As String

        Dim objType As System.Type = objDate.GetType()

        If objType Is GetType(DateTime) Then
            Return DirectCast(objDate, DateTime).ToString(strFormat, ScmCommon.FormatGG)

        ElseIf objType Is GetType(String) Then
            Dim datDate As DateTime
            Dim strDate As String = DirectCast(objDate, String)
            If TryParseDate(strDate, datDate) Then
                Return datDate.ToString(strFormat, ScmCommon.FormatGG)
            End If
        End If

        Return objDate.ToString()
    End Function

    ''' <summary>
    ''' This runs on a worker thread. It lists the receive directory, picks the first zip whose name
    ''' starts with TouhyokuCode, downloads it to myWorkPlace, deletes it on the server, stores a
    ''' copy under backup/ on the server, then unzips it and merges it into the database. Every
    ''' network stage that fails does the same cleanup: clear busy, log, show a balloon, power down
    ''' the adapter on the power-down path, clear manual mode and return. The final cleanup deletes
    ''' every .csv and .zip in myWorkPlace.
    ''' </summary>
    Private Sub ThreadFTP受信()

        Dim bRet As Boolean
        Dim strMsg As String
        Dim idxSpace As Integer
        Dim ftpUri As Uri = Nothing
        Dim ftpRequest As Net.FtpWebRequest = Nothing
        Dim ftpResponse As Net.FtpWebResponse = Nothing
        Dim i As Integer
        Dim strFileName As String = String.Empty

        logput("FTP受信開始")
        Dim sR As StreamReader
        Dim dirListStr As String
        '■LISTコマンドを利用して、ディレクトリの一覧を取得する
        Try
            'ファイル名の最後が"/"でない時は、付ける
            If strAdrRcv.EndsWith("/") = False Then strAdrRcv &= "/"
            'サーバのディレクトリの一覧を取得する
            ftpUri = New Uri("ftp://" & strAdrRcv)

            ftpRequest = DirectCast(System.Net.WebRequest.Create(ftpUri), System.Net.FtpWebRequest)
            ftpRequest.Credentials = New Net.NetworkCredential(FtpUserName, FtpPassword)
            ftpRequest.Method = "LIST"
            ftpRequest.KeepAlive = False
            ftpRequest.UsePassive = True

            ftpResponse = DirectCast( _
            ftpRequest.GetResponse(), System.Net.FtpWebResponse)
        Catch ex As Exception
            If ftpResponse IsNot Nothing Then
                ftpResponse.Close()
            End If
            bBusyFlag = False       '受信スレッドから呼ばれた場合のシャットダウン
            strMsg = "（ファイル一覧取得）受信元へのアクセスがＮＧ。" & ex.Message
            logput(strMsg)
            dispBaloonWindow(strRcvErrMsg, 2)
            '無線利用なら待機中にネットワークを断にする。
            If intSentaku > 0 Then
                SwitchNetworkInterface(curNetworkName, False)
            End If

            manualTxMode = False
            Exit Sub
        End Try
        '一覧を受信
        sR = New StreamReader(ftpResponse.GetResponseStream())
        dirListStr = sR.ReadToEnd
        sR.Close()

        '改行コードで区切って、配列に格納
        Dim strArray() As String
        ' The listing is split on CRLF only. The empty piece after the last line break is skipped
        ' by the length check below.
        strArray = Split(dirListStr, vbCrLf)
        'ファイルを取得
        For i = 0 To UBound(strArray)
            If strArray(i).Length > 0 Then
                '最後に現れるスペースを検索
                idxSpace = strArray(i).LastIndexOf(" "c)
                '最後のスペース以降がファイル名
                strFileName = strArray(i).Substring(idxSpace + 1)
                'ファイル名.zipが存在し、対象投票区コードであればbreak
                If strFileName.IndexOf(".zip") > 0 Then
                    ' A candidate name shorter than TouhyokuCodeKeta characters makes Substring
                    ' throw an ArgumentOutOfRangeException. This loop is not inside a Try.
                    If strFileName.Substring(0, TouhyokuCodeKeta) = TouhyokuCode Then
                        Exit For
                    End If
                End If
            End If
        Next i
        'ファイルがなければEXIT
        If i > UBound(strArray) Then
            'ファイルがなかった
            ftpResponse.Close()
            bBusyFlag = False       '受信スレッドから呼ばれた場合のシャットダウン
            logput("FTP受信：受信データなし")
            '無線利用なら待機中にネットワークを断にする。
            If intSentaku > 0 Then
                SwitchNetworkInterface(curNetworkName, False)
            End If
            manualTxMode = False
            Exit Sub
        End If
        '■RETRコマンドを利用して、ファイルを受信サーバーから取得する
        Try

            ' Only the first matching file is handled per cycle. Further matching files remain on
            ' the server for later cycles.
            DwnFileName = strFileName 'first file
            ftpUri = New Uri("ftp://" & strAdrRcv & DwnFileName)
            ' The local copy keeps the server's file name. Zip解凍 and 当日投票ＭＤＢ更新 both find it
            ' through DwnFullFileName.
            DwnFullFileName = myWorkPlace & "\" & strFileName

            ftpRequest = DirectCast( _
               System.Net.WebRequest.Create(ftpUri), _
               System.Net.FtpWebRequest)
            ftpRequest.Credentials = New Net.NetworkCredential(FtpUserName, FtpPassword)
            ftpRequest.Method = "RETR"
            ftpRequest.KeepAlive = False
            ftpRequest.UsePassive = True
            ftpRequest.UseBinary = True

            ftpResponse = DirectCast( _
               ftpRequest.GetResponse(), System.Net.FtpWebResponse)

            'ResponseStreamを取得
            Dim resStrm As System.IO.Stream = _
                ftpResponse.GetResponseStream()
            'ファイルに保存するためのFileStreamを作成
            Dim fs As New System.IO.FileStream( _
                DwnFullFileName, _
                System.IO.FileMode.Create, _
                System.IO.FileAccess.Write)

            'ResponseStreamからダウンロードし、FileStreamに書き込む
            Dim bs As Byte()
            ' The download is copied in 1024-byte blocks until the response stream returns 0.
            ' FileMode.Create replaces any file of the same name.
            ReDim bs(1023)
            While (True)
                'データをダウンロード
                Dim len As Integer = resStrm.Read(bs, 0, bs.Length)
                If len = 0 Then Exit While
                'ファイルに書き込む
                fs.Write(bs, 0, len)
            End While
            fs.Close()
            resStrm.Close()

            ftpResponse.Close()
            If ftpResponse.StatusDescription.IndexOf("226") >= 0 Then
                'ファイルのダウンロードが完了し、正常にサーバーが終了した
                logput("受信に成功しました。" & DwnFileName)
            End If
        Catch ex As Exception
            If ftpResponse IsNot Nothing Then
                ftpResponse.Close()
            End If
            bBusyFlag = False       '受信スレッドから呼ばれた場合のシャットダウン
            strMsg = "受信元へのアクセスがＮＧ。" & DwnFileName
            logput(strMsg)
            dispBaloonWindow(strRcvErrMsg, 2)
            '無線利用なら待機中にネットワークを断にする。
            If intSentaku > 0 Then
                SwitchNetworkInterface(curNetworkName, False)
            End If
            manualTxMode = False
            Exit Sub
        End Try
        '■DELEコマンドを利用して、受信サーバーの受信済みファイルを消去する
        Try ' delete
            ' The server copy is deleted before the backup copy is stored. If the backup upload
            ' below fails, the downloaded file in myWorkPlace is not unpacked in this run.
            ftpUri = New Uri("ftp://" & strAdrRcv & DwnFileName)
            ftpRequest = DirectCast( _
               System.Net.WebRequest.Create(ftpUri), _
               System.Net.FtpWebRequest)
            ftpRequest.Credentials = New Net.NetworkCredential(FtpUserName, FtpPassword)
            ftpRequest.Method = "DELE"
            ftpRequest.KeepAlive = False
            ftpRequest.UsePassive = True
            ftpRequest.UseBinary = True

            ftpResponse = DirectCast( _
               ftpRequest.GetResponse(), System.Net.FtpWebResponse)
            ftpResponse.Close()
            If ftpResponse.StatusDescription.IndexOf("250") >= 0 Then
            End If

        Catch ex As Exception
            If ftpResponse IsNot Nothing Then
                ftpResponse.Close()
            End If
            bBusyFlag = False       '受信スレッドから呼ばれた場合のシャットダウン
            strMsg = "（削除）受信元へのアクセスがＮＧ。" & DwnFileName
            logput(strMsg)
            dispBaloonWindow(strRcvErrMsg, 2)
            '無線利用なら待機中にネットワークを断にする。
            If intSentaku > 0 Then
                SwitchNetworkInterface(curNetworkName, False)
            End If

            manualTxMode = False
            Exit Sub

        End Try
        '■バックアップディレクトリにファイル退避
        Try
            ' The backup copy goes to the backup subdirectory relative to the receive directory
            ' and is uploaded from the local download, not copied on the server.
            ftpUri = New Uri("ftp://" & strAdrRcv & "backup/" & DwnFileName)

            ftpRequest = DirectCast( _
               System.Net.WebRequest.Create(ftpUri), _
               System.Net.FtpWebRequest)
            ftpRequest.Credentials = New Net.NetworkCredential(FtpUserName, FtpPassword)
            ftpRequest.Method = "STOR"
            ftpRequest.KeepAlive = False
            ftpRequest.UsePassive = True
            ftpRequest.UseBinary = True

            'RequestStreamを取得ディレクトリに STOR する
            Dim reqStrm As System.IO.Stream = _
                ftpRequest.GetRequestStream()

            'ファイルを開く
            Dim fs As New System.IO.FileStream( _
                DwnFullFileName, _
                System.IO.FileMode.Open, _
                System.IO.FileAccess.Read)
            'RequestStreamに書き込む
            Dim bs As Byte()
            ReDim bs(1023)
            Do While (True)
                'ファイルから読み込む
                Dim len As Integer = fs.Read(bs, 0, bs.Length)
                If len = 0 Then Exit Do
                'サーバーに書き込む
                reqStrm.Write(bs, 0, len)
            Loop
            fs.Close()
            reqStrm.Close()

            ftpResponse = DirectCast( _
               ftpRequest.GetResponse(), System.Net.FtpWebResponse)

            ftpResponse.Close()
            If ftpResponse.StatusDescription.IndexOf("226") >= 0 Then
                'ファイルのアップロードが完了し、サーバーが閉じられた
            End If

        Catch ex As Exception
            If ftpResponse IsNot Nothing Then
                ftpResponse.Close()
            End If
            bBusyFlag = False       '受信スレッドから呼ばれた場合のシャットダウン
            strMsg = "（退避）受信元へのアクセスがＮＧ。" & DwnFileName

            logput(strMsg)
            dispBaloonWindow(strRcvErrMsg, 2)
            '無線利用なら待機中にネットワークを断にする。
            If intSentaku > 0 Then
                SwitchNetworkInterface(curNetworkName, False)
            End If

            manualTxMode = False

            Exit Sub
        End Try


        '■解凍処理 2014/04/12
        bRet = Zip解凍()
        '■当日投票ＭＤＢ更新処理
        If bRet = True Then
            bRet = 当日投票ＭＤＢ更新()
        End If
        ' CSV,ZIP の削除
        Dim txtFile As String
        Dim txtFileZip As String
        ' This deletes every CSV and zip in myWorkPlace, including the downloaded archive and any
        ' CSV left there by a send cycle whose write-back failed.
        For Each txtFile In System.IO.Directory.GetFiles(myWorkPlace, "*.csv")
            System.IO.File.Delete(txtFile)
        Next
        For Each txtFileZip In System.IO.Directory.GetFiles( _
            myWorkPlace, "*.zip")
            System.IO.File.Delete(txtFileZip)

        Next
        ' This is the normal end of a full cycle: busy is cleared only after the merge and the
        ' cleanup.
        bBusyFlag = False       '受信スレッドから呼ばれた場合のシャットダウン
        '無線利用なら待機中にネットワークを断にする。
        If intSentaku > 0 Then
            SwitchNetworkInterface(curNetworkName, False)
        End If
        manualTxMode = False
        logput("FTP受信：受信に成功")

    End Sub
    ''' <summary>
    ''' This merges the downloaded CSV into 投票情報, one line at a time. Each line is split on commas
    ''' into at least 58 fields, indexes 0 to 57. The row is looked up by five key columns plus a
    ''' cancellation-date condition. Exactly one match means the state transition is checked, then
    ''' the timestamps are compared, then the row is updated. Any other match count inserts a new
    ''' row. An exception on any line stops the file; earlier lines stay applied. The result is True
    ''' only when every line was processed.
    ''' </summary>
    Private Function 当日投票ＭＤＢ更新() As Boolean
        Dim rowsAffected As Integer
        Dim strMsg As String
        Dim intSys投票状態 As Integer
        Dim sr As StreamReader = Nothing
        Dim txtline As String
        Dim strArray() As String
        Dim cnsDB As clsOperateMDB = Nothing
        Dim Command As OleDbCommand
        Dim bolError As Boolean = False
        Dim bt As Boolean = False
        Dim strCurrentDate As String
        Dim dateSystem As DateTime
        Dim dateChanged As DateTime
        Dim compare As Integer
        ' Today in the current culture's short date pattern. It is compared with Jet's Format of
        ' 取消日時 in both the lookup and the update.
        strCurrentDate = DateTime.Now.ToString("d")  '　2014/7/12
        ' The CSV is expected next to the downloaded zip with the same base name. For example,
        ' abc.zip gives abc.csv in the same folder.
        CsvFileName = IO.Path.ChangeExtension(DwnFullFileName, "csv")
        If File.Exists(CsvFileName) = False Then
            strMsg = "受信データCSVがありません。"
            logput(strMsg)
            Return False
        End If

        cnsDB = Nothing
        Command = New OleDbCommand
        Try
            cnsDB = New clsOperateMDB
            cnsDB.OpenConnection(dataSourceMDB)
            Command.Connection = cnsDB.mConnection

            ' Encoding.Default is the system ANSI code page.
            sr = New StreamReader(CsvFileName, System.Text.Encoding.Default)

            Do While sr.Peek() >= 0
                txtline = sr.ReadLine()
                ' Fields are split at every comma with no handling of quotes, so the field
                ' positions used below assume that no value contains a comma.
                strArray = txtline.Split(","c)
                ' OleDb binds ? placeholders by position. Clearing the collection before each
                ' statement keeps the parameters added by AddSqlParameter in step with the
                ' placeholders in the new SQL.
                Command.Parameters.Clear()
                'すでに送信日時が書かれている個人番号のみ比較対象にする
                MySql = "SELECT 投票状態, 送信日時, 変更日時 FROM 投票情報 WHERE 個人番号 = " & AddSqlParameter(Command, strArray(0))
                MySql = MySql & " AND 名簿区分 = " & AddSqlParameter(Command, strArray(1))
                MySql = MySql & " AND 執行日 = " & AddSqlParameter(Command, CDate(strArray(2)))
                MySql = MySql & " AND 選挙ID = " & AddSqlParameter(Command, strArray(3))
                MySql = MySql & " AND 処理ID = " & AddSqlParameter(Command, strArray(4))
                ' 取消日時があって同じ日なら更新する
                MySql = MySql & " AND (取消日時 IS NULL OR Format(取消日時,""yyyy/mm/dd"") = #" & strCurrentDate & "#);"
                Command.CommandText = MySql
                mDataTable = New DataTable
                Using oleDta As New OleDbDataAdapter(Command)
                    oleDta.Fill(mDataTable)
                End Using

                ' 個人番号、名簿区分、執行日、選挙ID、処理IDの一致する投票情報レコードは1件なはず。
                ' 行が見つかった場合
                If mDataTable.Rows.Count = 1 Then
                    ' An empty 投票状態 is treated as state 0 in the transition checks below.
                    If mDataTable.Rows(0).Item("投票状態").ToString.Length = 0 Then
                        intSys投票状態 = 0
                    Else
                        intSys投票状態 = CInt(mDataTable.Rows(0).Item("投票状態"))
                    End If
                    ' Field 7 is the incoming state. 1 or 8 applies only over current 1. 2 or 9
                    ' applies over 1 or 2. 3 applies over 1, 3 or 7. 6 applies over 6. 7 applies
                    ' over 0, 1, 3 or 7. The listed conflicting states are logged and flagged; 4,
                    ' 5 and any other current state skip silently. Incoming values with no case
                    ' here go straight to the timestamp check, and an empty field 7 makes CInt
                    ' throw, which ends the whole merge.
                    Select Case CInt(strArray(7))
                        Case 1, 8 '交付
                            Select Case intSys投票状態
                                Case 0, 2, 3, 6, 7
                                    logput("当日投票ＭＤＢ・不整合" & strArray(0))
                                    bolError = True '2015/12/11
                                    Continue Do
                                Case 1  '交付へ更新
                                Case 4, 5
                                    Continue Do
                                Case Else
                                    Continue Do
                            End Select
                        Case 2, 9 '委任
                            Select Case intSys投票状態
                                Case 0, 3, 6, 7
                                    logput("当日投票ＭＤＢ・不整合。" & strArray(0))
                                    bolError = True '2015/12/11
                                    Continue Do
                                Case 1, 2  '委任へ
                                Case 4, 5
                                    Continue Do
                                Case Else
                                    Continue Do
                            End Select
                        Case 3 ' RET
                            Select Case intSys投票状態
                                Case 0, 2, 6
                                    logput("当日投票ＭＤＢ・不整合。" & strArray(0))
                                    bolError = True '2015/12/11
                                    Continue Do
                                Case 1, 3, 7  'RET
                                Case 4, 5
                                    Continue Do
                                Case Else
                                    Continue Do
                            End Select
                        Case 6 '手帰
                            Select Case intSys投票状態
                                Case 0, 1, 2, 3, 7
                                    logput("当日投票ＭＤＢ・不整合。" & strArray(0))
                                    bolError = True '2015/12/11
                                    Continue Do
                                Case 6
                                Case 4, 5
                                    Continue Do
                                Case Else
                                    Continue Do
                            End Select
                        Case 7 '取消
                            Select Case intSys投票状態
                                Case 0, 1, 3, 7
                                Case 2, 6
                                    logput("当日投票ＭＤＢ・不整合。" & strArray(0))
                                    bolError = True '2015/12/11
                                    Continue Do
                                Case 4, 5
                                    Continue Do
                                Case Else
                                    Continue Do
                            End Select

                    End Select
                    ' Empty timestamps become New DateTime, which equals MinValue, so a row never
                    ' sent compares as older than any CSV send time.
                    Dim stSys送信日時 = mDataTable.Rows(0).Item("送信日時").ToString
                    Dim stSys変更日時 = mDataTable.Rows(0).Item("変更日時").ToString
                    dateSystem = If(stSys送信日時.Length > 0, DateTime.Parse(stSys送信日時), New DateTime)
                    dateChanged = New DateTime

                    If stSys変更日時.Length > 0 Then
                        dateChanged = DateTime.Parse(stSys変更日時)
                    End If
                    ' Field 53 is the CSV's send time. An empty or unparsable value makes Parse
                    ' throw and stops the whole merge.
                    Dim datCsv送信日時 As DateTime = DateTime.Parse(strArray(53))
                    ' A CSV older than the stored send time matches no case, so the row is left as
                    ' it is.
                    compare = System.DateTime.Compare(datCsv送信日時, dateSystem)
                    Select Case compare
                        Case Is >= 0   '「CSVの送信日時」 >= レコードの送信日時
                            'レコードの変更日時が存在する場合
                            If dateChanged <> Nothing Then
                                compare = System.DateTime.Compare(datCsv送信日時, dateChanged)
                                If compare < 0 Then
                                    Continue Do   'レコードの変更日時がCSVの送信日時より新しい場合は更新しない
                                End If
                            End If
                            ' The SET list covers fields 4 to 57 in CSV order, followed by the
                            ' five-key WHERE. A non-empty field adds a parameter and a ?, while an
                            ' empty field writes the text NULL with no parameter, so the number of
                            ' parameters varies from line to line but their order always matches
                            ' the text.
                            Command.Parameters.Clear()
                            MySql = "UPDATE 投票情報 SET"
                            ' 処理ID is both set and used in the WHERE, always with the same CSV
                            ' value, so the key itself is not changed.
                            If strArray(4).Length > 0 Then
                                MySql = MySql & " 処理ID = " & AddSqlParameter(Command, strArray(4)) & ","
                            Else
                                MySql = MySql & " 処理ID = NULL,"
                            End If
                            If strArray(5).Length > 0 Then
                                MySql = MySql & " 取消日時 = " & AddSqlParameter(Command, CDate(strArray(5))) & ","
                            Else
                                MySql = MySql & " 取消日時 = NULL,"
                            End If
                            If strArray(6).Length > 0 Then
                                MySql = MySql & " 受付区分 = " & AddSqlParameter(Command, strArray(6)) & ","
                            Else
                                MySql = MySql & " 受付区分 = NULL,"
                            End If
                            If strArray(7).Length > 0 Then
                                MySql = MySql & " 投票状態 = " & AddSqlParameter(Command, strArray(7)) & ","
                            Else
                                MySql = MySql & " 投票状態 = NULL,"
                            End If
                            If strArray(8).Length > 0 Then
                                MySql = MySql & " 投票事由 = " & AddSqlParameter(Command, strArray(8)) & ","
                            Else
                                MySql = MySql & " 投票事由 = NULL,"
                            End If
                            If strArray(9).Length > 0 Then
                                MySql = MySql & " 名簿対照処理日時 = " & AddSqlParameter(Command, CDate(strArray(9))) & ","
                            Else
                                MySql = MySql & " 名簿対照処理日時 = NULL,"
                            End If
                            If strArray(10).Length > 0 Then
                                MySql = MySql & " 名簿対照処理端末 = " & AddSqlParameter(Command, strArray(10)) & ","
                            Else
                                MySql = MySql & " 名簿対照処理端末 = NULL,"
                            End If

                            If strArray(11).Length > 0 Then
                                MySql = MySql & " 投票日 = " & AddSqlParameter(Command, CDate(strArray(11))) & ","
                            Else
                                MySql = MySql & " 投票日 = NULL,"
                            End If
                            If strArray(12).Length > 0 Then
                                MySql = MySql & " 投票方法 = " & AddSqlParameter(Command, strArray(12)) & ","
                            Else
                                MySql = MySql & " 投票方法 = NULL,"
                            End If
                            If strArray(13).Length > 0 Then
                                MySql = MySql & " 投票結果 = " & AddSqlParameter(Command, strArray(13)) & ","
                            Else
                                MySql = MySql & " 投票結果 = NULL,"
                            End If
                            If strArray(14).Length > 0 Then
                                MySql = MySql & " 投票場所 = " & AddSqlParameter(Command, strArray(14)) & ","
                            Else
                                MySql = MySql & " 投票場所 = NULL,"
                            End If

                            If strArray(15).Length > 0 Then
                                MySql = MySql & " 投票処理日時 = " & AddSqlParameter(Command, CDate(strArray(15))) & ","
                            Else
                                MySql = MySql & " 投票処理日時 = NULL,"
                            End If
                            If strArray(16).Length > 0 Then
                                MySql = MySql & " 投票処理端末 = " & AddSqlParameter(Command, strArray(16)) & ","
                            Else
                                MySql = MySql & " 投票処理端末 = NULL,"
                            End If

                            If strArray(17).Length > 0 Then
                                MySql = MySql & " 不在請求日 = " & AddSqlParameter(Command, CDate(strArray(17))) & ","
                            Else
                                MySql = MySql & " 不在請求日 = NULL,"
                            End If
                            If strArray(18).Length > 0 Then
                                MySql = MySql & " 不在請求方法 = " & AddSqlParameter(Command, strArray(18)) & ","
                            Else
                                MySql = MySql & " 不在請求方法 = NULL,"
                            End If

                            If strArray(19).Length > 0 Then
                                MySql = MySql & " 不在請求者区分 = " & AddSqlParameter(Command, strArray(19)) & ","
                            Else
                                MySql = MySql & " 不在請求者区分 = NULL,"
                            End If

                            If strArray(20).Length > 0 Then
                                MySql = MySql & " 不在交付日 = " & AddSqlParameter(Command, CDate(strArray(20))) & ","
                            Else
                                MySql = MySql & " 不在交付日 = NULL,"
                            End If
                            If strArray(21).Length > 0 Then
                                MySql = MySql & " 不在交付方法 = " & AddSqlParameter(Command, strArray(21)) & ","
                            Else
                                MySql = MySql & " 不在交付方法 = NULL,"
                            End If

                            If strArray(22).Length > 0 Then
                                MySql = MySql & " 不在交付場所 = " & AddSqlParameter(Command, strArray(22)) & ","
                            Else
                                MySql = MySql & " 不在交付場所 = NULL,"
                            End If
                            If strArray(23).Length > 0 Then
                                MySql = MySql & " 不在交付処理日時 = " & AddSqlParameter(Command, CDate(strArray(23))) & ","
                            Else
                                MySql = MySql & " 不在交付処理日時 = NULL,"
                            End If

                            If strArray(24).Length > 0 Then
                                MySql = MySql & " 不在交付処理端末 = " & AddSqlParameter(Command, strArray(24)) & ","
                            Else
                                MySql = MySql & " 不在交付処理端末 = NULL,"
                            End If

                            If strArray(25).Length > 0 Then
                                MySql = MySql & " 不在受理日 = " & AddSqlParameter(Command, CDate(strArray(25))) & ","
                            Else
                                MySql = MySql & " 不在受理日 = NULL,"
                            End If
                            If strArray(26).Length > 0 Then
                                MySql = MySql & " 不在受理方法 = " & AddSqlParameter(Command, strArray(26)) & ","
                            Else
                                MySql = MySql & " 不在受理方法 = NULL,"
                            End If

                            If strArray(27).Length > 0 Then
                                MySql = MySql & " 不在受理結果 = " & AddSqlParameter(Command, strArray(27)) & ","
                            Else
                                MySql = MySql & " 不在受理結果 = NULL,"
                            End If

                            If strArray(28).Length > 0 Then
                                MySql = MySql & " 不在受理場所 = " & AddSqlParameter(Command, strArray(28)) & ","
                            Else
                                MySql = MySql & " 不在受理場所 = NULL,"
                            End If

                            If strArray(29).Length > 0 Then
                                MySql = MySql & " 不在受理処理日時 = " & AddSqlParameter(Command, CDate(strArray(29))) & ","
                            Else
                                MySql = MySql & " 不在受理処理日時 = NULL,"
                            End If

                            If strArray(30).Length > 0 Then
                                MySql = MySql & " 不在受理処理端末 = " & AddSqlParameter(Command, strArray(30)) & ","
                            Else
                                MySql = MySql & " 不在受理処理端末 = NULL,"
                            End If

                            If strArray(31).Length > 0 Then
                                MySql = MySql & " 不在証明書発行 = " & AddSqlParameter(Command, strArray(31)) & ","
                            Else
                                MySql = MySql & " 不在証明書発行 = NULL,"
                            End If
                            If strArray(32).Length > 0 Then
                                MySql = MySql & " 投票立会人１ = " & AddSqlParameter(Command, strArray(32)) & ","
                            Else
                                MySql = MySql & " 投票立会人１ = NULL,"
                            End If
                            If strArray(33).Length > 0 Then
                                MySql = MySql & " 投票立会人２ = " & AddSqlParameter(Command, strArray(33)) & ","
                            Else
                                MySql = MySql & " 投票立会人２ = NULL,"
                            End If
                            If strArray(34).Length > 0 Then
                                MySql = MySql & " 代理事由 = " & AddSqlParameter(Command, strArray(34)) & ","
                            Else
                                MySql = MySql & " 代理事由 = NULL,"
                            End If
                            If strArray(35).Length > 0 Then
                                MySql = MySql & " 代理補助者氏名１ = " & AddSqlParameter(Command, strArray(35)) & ","
                            Else
                                MySql = MySql & " 代理補助者氏名１ = NULL,"
                            End If
                            If strArray(36).Length > 0 Then
                                MySql = MySql & " 代理補助者氏名２ = " & AddSqlParameter(Command, strArray(36)) & ","
                            Else
                                MySql = MySql & " 代理補助者氏名２ = NULL,"
                            End If
                            If strArray(37).Length > 0 Then
                                MySql = MySql & " 返票事由 = " & AddSqlParameter(Command, strArray(37)) & ","
                            Else
                                MySql = MySql & " 返票事由 = NULL,"
                            End If
                            If strArray(38).Length > 0 Then
                                MySql = MySql & " 返票受付日 = " & AddSqlParameter(Command, CDate(strArray(38))) & ","
                            Else
                                MySql = MySql & " 返票受付日 = NULL,"
                            End If
                            If strArray(39).Length > 0 Then
                                MySql = MySql & " 返票受付場所 = " & AddSqlParameter(Command, strArray(39)) & ","
                            Else
                                MySql = MySql & " 返票受付場所 = NULL,"
                            End If
                            If strArray(40).Length > 0 Then
                                MySql = MySql & " 返票受付処理日時 = " & AddSqlParameter(Command, CDate(strArray(40))) & ","
                            Else
                                MySql = MySql & " 返票受付処理日時 = NULL,"
                            End If
                            If strArray(41).Length > 0 Then
                                MySql = MySql & " 返票受付処理端末 = " & AddSqlParameter(Command, strArray(41)) & ","
                            Else
                                MySql = MySql & " 返票受付処理端末 = NULL,"
                            End If
                            If strArray(42).Length > 0 Then
                                MySql = MySql & " 拒否理由 = " & AddSqlParameter(Command, strArray(42)) & ","
                            Else
                                MySql = MySql & " 拒否理由 = NULL,"
                            End If
                            If strArray(43).Length > 0 Then
                                MySql = MySql & " 不在施設番号 = " & AddSqlParameter(Command, strArray(43)) & ","
                            Else
                                MySql = MySql & " 不在施設番号 = NULL,"
                            End If

                            If strArray(44).Length > 0 Then
                                MySql = MySql & " 不在交付一括処理ID = " & AddSqlParameter(Command, strArray(44)) & ","
                            Else
                                MySql = MySql & " 不在交付一括処理ID = NULL,"
                            End If
                            If strArray(45).Length > 0 Then
                                MySql = MySql & " 不在受理一括処理ID = " & AddSqlParameter(Command, strArray(45)) & ","
                            Else
                                MySql = MySql & " 不在受理一括処理ID = NULL,"
                            End If
                            If strArray(46).Length > 0 Then
                                MySql = MySql & " 不在返票一括処理ID = " & AddSqlParameter(Command, strArray(46)) & ","
                            Else
                                MySql = MySql & " 不在返票一括処理ID = NULL,"
                            End If
                            If strArray(47).Length > 0 Then '20151118変更
                                MySql = MySql & " カウンタ = " & AddSqlParameter(Command, strArray(47)) & ","
                            Else
                                MySql = MySql & " カウンタ = NULL,"
                            End If


                            If strArray(48).Length > 0 Then
                                MySql = MySql & " 滞在地転送先郵便番号 = " & AddSqlParameter(Command, strArray(48)) & ","
                            Else
                                MySql = MySql & " 滞在地転送先郵便番号 = NULL,"
                            End If
                            If strArray(49).Length > 0 Then
                                MySql = MySql & " 滞在地転送先住所１ = " & AddSqlParameter(Command, strArray(49)) & ","
                            Else
                                MySql = MySql & " 滞在地転送先住所１ = NULL,"
                            End If
                            If strArray(50).Length > 0 Then
                                MySql = MySql & " 滞在地転送先住所２ = " & AddSqlParameter(Command, strArray(50)) & ","
                            Else
                                MySql = MySql & " 滞在地転送先住所２ = NULL,"
                            End If
                            If strArray(51).Length > 0 Then
                                MySql = MySql & " UpdateTime = " & AddSqlParameter(Command, CDate(strArray(51))) & ","
                            Else
                                MySql = MySql & " UpdateTime = NULL,"
                            End If
                            If strArray(52).Length > 0 Then
                                MySql = MySql & " UpdateUser = " & AddSqlParameter(Command, strArray(52)) & ","
                            Else
                                MySql = MySql & " UpdateUser = NULL,"
                            End If

                            If strArray(53).Length > 0 Then
                                MySql = MySql & " 送信日時 = " & AddSqlParameter(Command, CDate(strArray(53))) & ","
                            Else
                                MySql = MySql & " 送信日時 = NULL,"
                            End If

                            If strArray(54).Length > 0 Then
                                MySql = MySql & " 変更日時 = " & AddSqlParameter(Command, CDate(strArray(54))) & ","
                            Else
                                MySql = MySql & " 変更日時 = NULL,"
                            End If
                            If strArray(55).Length > 0 Then
                                MySql = MySql & " 発表日時 = " & AddSqlParameter(Command, CDate(strArray(55))) & ","
                            Else
                                MySql = MySql & " 発表日時 = NULL,"
                            End If
                            If strArray(56).Length > 0 Then
                                MySql = MySql & " 発表送信日時 = " & AddSqlParameter(Command, CDate(strArray(56))) & ","
                            Else
                                MySql = MySql & " 発表送信日時 = NULL,"
                            End If

                            ' The barcode is always sent as a parameter, even when empty, so an
                            ' empty field stores an empty string rather than NULL.
                            MySql = MySql & " バーコード = " & AddSqlParameter(Command, strArray(57))

                            ' The WHERE repeats the lookup's conditions, so the update hits the
                            ' same row that the SELECT found.
                            MySql = MySql & " WHERE 個人番号 = " & AddSqlParameter(Command, strArray(0))
                            MySql = MySql & " AND 名簿区分 = " & AddSqlParameter(Command, strArray(1))
                            MySql = MySql & " AND 執行日 = " & AddSqlParameter(Command, CDate(strArray(2)))
                            MySql = MySql & " AND 選挙ID = " & AddSqlParameter(Command, strArray(3))
                            MySql = MySql & " AND 処理ID = " & AddSqlParameter(Command, strArray(4))
                            ' 取消日時が同じ日なら更新する
                            MySql = MySql & " AND (取消日時 IS NULL OR Format(取消日時,""yyyy/mm/dd"") = #" & strCurrentDate & "#);"
                            Command.CommandText = MySql
                            rowsAffected = Command.ExecuteNonQuery()
                    End Select

                Else
                    '上記クエリーで投票情報無しなら新規登録する
                    Command.Parameters.Clear()
                    ' The column list follows CSV fields 0 to 57 in order. The VALUES built below
                    ' must keep exactly that order, because placeholders are matched by position.
                    MySql = "INSERT INTO 投票情報"
                    MySql = MySql & " (個人番号,名簿区分,執行日,選挙ID,"

                    MySql = MySql & "処理ID,取消日時,受付区分,投票状態,"
                    MySql = MySql & "投票事由,名簿対照処理日時,名簿対照処理端末,投票日,"
                    MySql = MySql & "投票方法,投票結果,投票場所,投票処理日時,"
                    MySql = MySql & "投票処理端末,不在請求日,不在請求方法,不在請求者区分,"
                    MySql = MySql & "不在交付日,不在交付方法,不在交付場所,不在交付処理日時,"
                    MySql = MySql & "不在交付処理端末,不在受理日,不在受理方法,不在受理結果,"
                    MySql = MySql & "不在受理場所,不在受理処理日時,不在受理処理端末,不在証明書発行,"
                    MySql = MySql & "投票立会人１,投票立会人２,代理事由,代理補助者氏名１,"
                    MySql = MySql & "代理補助者氏名２,返票事由,返票受付日,返票受付場所,"
                    MySql = MySql & "返票受付処理日時,返票受付処理端末,拒否理由,不在施設番号,"
                    MySql = MySql & "不在交付一括処理ID,不在受理一括処理ID,不在返票一括処理ID,カウンタ,"
                    MySql = MySql & "滞在地転送先郵便番号,滞在地転送先住所１,滞在地転送先住所２,UpdateTime,"
                    MySql = MySql & "UpdateUser,送信日時,変更日時,発表日時,"
                    MySql = MySql & "発表送信日時,バーコード) "

                    MySql = MySql & " VALUES ("
                    ' The first five key fields are always added as parameters, even when empty.
                    ' Only from field 5 onward does an empty field become NULL.
                    MySql = MySql & AddSqlParameter(Command, strArray(0)) & ","
                    MySql = MySql & AddSqlParameter(Command, strArray(1)) & ","
                    MySql = MySql & AddSqlParameter(Command, CDate(strArray(2))) & ","
                    MySql = MySql & AddSqlParameter(Command, strArray(3)) & ","
                    MySql = MySql & AddSqlParameter(Command, strArray(4)) & ","

                    If strArray(5).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(5))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(6).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(6)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(7).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(7)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(8).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(8)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(9).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(9))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(10).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(10)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(11).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(11))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(12).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(12)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(13).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(13)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(14).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(14)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(15).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(15))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(16).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(16)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If


                    If strArray(17).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(17))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(18).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(18)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(19).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(19)) & ","    '不在請求者区分
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(20).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(20))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(21).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(21)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(22).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(22)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(23).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(23))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(24).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(24)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(25).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(25))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(26).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(26)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(27).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(27)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(28).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(28)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(29).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(29))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(30).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(30)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(31).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(31)) & ","    '不在証明書発行
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(32).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(32)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(33).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(33)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(34).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(34)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(35).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(35)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(36).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(36)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    '返票受付処理
                    If strArray(37).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(37)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(38).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(38))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(39).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(39)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(40).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(40))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(41).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(41)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(42).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(42)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(43).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(43)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(44).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(44)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(45).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(45)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(46).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(46)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(47).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(47)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(48).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(48)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(49).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(49)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(50).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(50)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(51).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(51))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(52).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, strArray(52)) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    If strArray(53).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(53))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(54).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(54))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(55).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(55))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If
                    If strArray(56).Length > 0 Then
                        MySql = MySql & AddSqlParameter(Command, CDate(strArray(56))) & ","
                    Else
                        MySql = MySql & "NULL,"
                    End If

                    MySql = MySql & AddSqlParameter(Command, strArray(57)) & ");" 'バーコード
                    Command.CommandText = MySql
                    rowsAffected = Command.ExecuteNonQuery()
                End If
            Loop
            ' This is reached only when every line was processed without an exception. Conflicts
            ' counted in bolError do not change this result.
            bt = True
            If bolError Then
                ' Conflicts are reported once per file with one balloon, after all lines have been
                ' handled.
                dispBaloonWindow(errMsgInconsistent, 2)
            End If
            logput("当日投票ＭＤＢ更新に成功しました")
        Catch ex As Exception
            strMsg = "当日投票ＭＤＢ更新に失敗しました。" & ex.Message

            logput(strMsg)

        Finally
            ' The Finally block closes the reader, connection and command on both success and
            ' failure, so a failed line does not leave the database file open.
            If Not sr Is Nothing Then
                sr.Close()
            End If
            If Not cnsDB Is Nothing Then
                cnsDB.CloseConnection()
            End If
            If Not Command Is Nothing Then
                Command.Dispose()
            End If
        End Try


        Return bt
    End Function
    ' 受信した値をパラメータとして Command に加え、SQL にはその位置に ? を置く
    Private Function AddSqlParameter(ByVal Command As OleDbCommand, ByVal objValue As Object) As String
        ' The name "?" is only a label. OleDb matches parameters to placeholders by their order in
        ' Parameters, so each call must happen in the same order as its ? appears in the SQL text.
        Command.Parameters.AddWithValue("?", objValue)
        Return "?"
    End Function
    ''' <summary>
    ''' This parses both strings and returns Compare(change time, send time): positive when the
    ''' change is later. For example, a change at 10:05 against a send at 10:00 gives a positive
    ''' result. Either string failing to parse throws.
    ''' </summary>
    Private Function compareDateTime(ByVal pst送信日時 As String, ByVal pst変更日時 As String) As Integer
        Dim datTrip As DateTime
        Dim datSystem As DateTime
        Dim compare As Integer

        datTrip = DateTime.Parse(pst変更日時)
        datSystem = DateTime.Parse(pst送信日時)
        compare = System.DateTime.Compare(datTrip, datSystem)
        If compare > 0 Then

        End If
        Return compare
    End Function
    ''' <summary>
    ''' バルーンポップアップ
    ''' </summary>
    ''' <param name="pStrMessage">本文</param>
    ''' <param name="pIconID">０：Icon無し、１：情報、２：エラー</param>
    ''' <remarks></remarks>
    Public Sub dispBaloonWindow(ByVal pStrMessage As String, ByVal pIconID As Int16)
        ' The icon is made visible first because a balloon can only show on a visible icon. The
        ' balloon is requested for 5000 ms, and timerBallon then clears it through deleteBallon
        ' after one minute. A pIconID outside 0 to 2 keeps the previously set icon.
        NotifyIcon1.Visible = True
        NotifyIcon1.BalloonTipTitle = "シンクロ君クライアント"
        NotifyIcon1.BalloonTipText = pStrMessage
        Select Case pIconID
            Case 0  'Icon無し
                NotifyIcon1.BalloonTipIcon = ToolTipIcon.None
            Case 1 '情報
                NotifyIcon1.BalloonTipIcon = ToolTipIcon.Info
            Case 2 'エラー
                NotifyIcon1.BalloonTipIcon = ToolTipIcon.Error
        End Select
        NotifyIcon1.ShowBalloonTip(5000)
        timerBallon.Interval = 1000 * 60  'ミリ秒　一分
        timerBallon.AutoReset = True
        timerBallon.Enabled = True
    End Sub

    ''' <summary>
    ''' This forms timer only hides the icon and stops itself; it is separate from timerBallon.
    ''' </summary>
    Private Sub ballonTimer_Tick(sender As Object, e As EventArgs) Handles ballonTimer.Tick
        ballonTimer.Enabled = False
        NotifyIcon1.Visible = False
    End Sub

    Private Sub btnBaloon_Click(sender As Object, e As EventArgs) Handles btnBaloon.Click
        dispBaloonWindow("テスト", 0)
    End Sub

    ''' <summary>
    ''' This zips whatever CsvFileName currently names, with the same naming rule as ThreadFTP送信.
    ''' </summary>
    Private Sub btnCompress_Click(sender As Object, e As EventArgs) Handles btnCompress.Click
        Dim strFn As String = System.IO.Path.GetFileNameWithoutExtension(CsvFileName)
        ZipFileName = strFn & ".zip"

        Call Zip圧縮(myWorkPlace & "\" & CsvFileName, myWorkPlace & "\" & ZipFileName, ZipPassword)
    End Sub

    ''' <summary>
    ''' This runs the extraction on the form thread. It creates and renames a CSV exactly as a real
    ''' cycle would.
    ''' </summary>
    Private Sub btnGetMDB_Click(sender As Object, e As EventArgs) Handles btnGetMDB.Click
        送信データ取得()

    End Sub

    ''' <summary>
    ''' This starts the receive thread directly, without checking bBusyFlag or the adapters.
    ''' </summary>
    Private Sub BtnFTP受信_Click(sender As Object, e As EventArgs) Handles BtnFTP受信.Click
        Dim thread2 As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ThreadFTP受信))
        thread2.Start()
    End Sub

    Private Sub btnMDB更新_Click(sender As Object, e As EventArgs) Handles btnMDB更新.Click
        Dim bRet As Boolean
        bRet = 当日投票ＭＤＢ更新()
        If bRet = True Then
            MsgBox("当日システムＭＤＢ更新は成功しました。", MsgBoxStyle.OkOnly)
        Else
            MsgBox("当日システムＭＤＢ更新は失敗しました。", MsgBoxStyle.OkOnly)
        End If
    End Sub

    Private Sub btn解凍_Click(sender As Object, e As EventArgs) Handles btn解凍.Click
        Dim bRet As Boolean
        ' A fixed archive name in myWorkPlace is unpacked into the application directory.
        DwnFullFileName = myWorkPlace & "\0012015041220161222114322.zip"
        bRet = Zip解凍()
        If bRet = True Then
            MsgBox("解凍は成功しました。", MsgBoxStyle.OkOnly)
        Else
            MsgBox("解凍は失敗しました。", MsgBoxStyle.OkOnly)
        End If
    End Sub

    Private Sub BtnFtp_Click(sender As Object, e As EventArgs) Handles BtnFtp.Click
        FTP送信()
    End Sub

    ''' <summary>
    ''' This calls the send routine directly, so the whole extract, zip and upload sequence runs on
    ''' the form thread.
    ''' </summary>
    Private Sub btn送信スレッド_Click(sender As Object, e As EventArgs) Handles btn送信スレッド.Click
        ThreadFTP送信()
    End Sub

    ''' <summary>
    ''' As with the send button, the receive routine runs synchronously on the form thread here.
    ''' </summary>
    Private Sub btn受信スレッド_Click(sender As Object, e As EventArgs) Handles btn受信スレッド.Click
        ThreadFTP受信()
    End Sub

    ''' ------------------------------------------------------
    ''' <summary>
    '''    サービスを発行するオブジェクトの生存期間を無限に設定する
    ''' </summary>
    ''' <remarks>
    ''' 　.NET Remoting の既定値ではサーバ側で発行したオブジェクトの生存期間
    ''' 　が5分に制限され、それ以降はRPC接続が切れるため無効になる
    ''' 　本メソッドではそれを回避するため生存期間を無限に設定する
    ''' ------------------------------------------------------
    ''' </remarks>
    Private Function OpenService() As Boolean

        ' The lease time is set globally before anything is published. The channel is HTTP with
        ' the default formatters, and it binds only to the loopback address on port 600.
        ' remoteService is published under the name synchro. If the port is already taken, for
        ' example by a second instance, the exception is shown in a message box and the form keeps
        ' running without the endpoint.
        Try

            '   オブジェクトの生存期間を無限に設定する
            System.Runtime.Remoting.Lifetime. _
                   LifetimeServices.LeaseTime = System.TimeSpan.Zero

            '   HTTPのチャンネルを600番ポートで初期化する（当日投票システムは同じ端末から呼ぶので、自端末からの接続だけを受ける）
            Dim chanelProps As New Hashtable
            chanelProps("port") = 600
            chanelProps("bindTo") = "127.0.0.1"
            ' Passing Nothing for both sink providers makes HttpChannel use its default
            ' formatters.
            Dim chanel As New HttpChannel(chanelProps, Nothing, Nothing)

            '   チャンネルを登録する
            ChannelServices.RegisterChannel(chanel, False)

            '   ローカルオブジェクトの参照渡し
            System.Runtime.Remoting.RemotingServices.Marshal(remoteService, "synchro")

            'ＨTTP チャンネルの受信を開始する
            chanel.StartListening(Nothing)

        Catch ex As Exception

            MessageBox.Show(ex.Message)
        End Try

    End Function
    ' 当日投票システムからの送信要求（Remoting のスレッドで呼ばれる）：手動送信と同じ処理をフォームのスレッドで行う
    Private Sub SendFromCalvoLin()
        ' BeginInvoke queues the call and returns at once, so the remote caller is not held up by
        ' the transfer. The manual-send handler's busy check can still refuse the request.
        Me.BeginInvoke(New EventHandler(AddressOf 手動送信ToolStripMenuItem_Click), 手動送信ToolStripMenuItem, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' This runs VPNリトライ.bat from the application folder when that file exists and does nothing
    ''' otherwise. The process is started and not waited on, so PingIntevalTimer_Tick goes on
    ''' scheduling the next attempt at once.
    ''' </summary>
    Private Sub VPN再接続()
        Dim Dircmd As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "VPNリトライ.bat")
        If System.IO.File.Exists(Dircmd) = True Then
        Else
            Exit Sub
        End If

        Dim psi As New ProcessStartInfo("VPNリトライ.bat")
        psi.WorkingDirectory = Application.StartupPath
        psi.CreateNoWindow = False
        Process.Start(psi)
    End Sub
End Class
