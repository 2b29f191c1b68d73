' Main starts the client: it allows only one running instance, creates the day's log file, lists
' the active network adapters, loads its own config into the public fields below, and opens setup
' dialogs when checkSetData finds a value missing. It then opens the config named by
' SolrorenConfig, requires DbKind "MDB", opens the database from ConnectMdb, reads voting day,
' district code, digit count and zip password, closes the database and shows Form1. makeLogFile
' must run before any logput, and every query needs clsMDB open. The other helpers toggle
' adapters, query WMI, search folders and write the log, while the My blocks wrap resources and
' settings.
Imports System
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Management
Imports System.Threading
Imports System.Configuration
Imports System.Collections.Specialized
Module ModuleMain

#Region "定数定義"
    ' 共通定数
    Public Const MISENTAKU As String = "未選択"
    ''' <summary>
    ''' Main reads this after DlgSet and DlgSetConfig close, and ends the program when it is True.
    ''' </summary>
    Public bSystemEndFlg As Boolean
    Public gDlgSetFocusId As Int16
    Public str名簿区分() As String
    Public int選挙ID() As Int16
    ''' <summary>
    ''' Ping targets that Main derives from AdrSend and AdrRcv through getPingIPadr; each is empty
    ''' when its address is blank or has no slash.
    ''' </summary>
    Public strAdrPing As String
    Public strJusinAdrPing As String
    Public strPingInterval As String
    Public intPingInterval As Integer
    Public iPingRetryCnt As Integer

    ' 日付書式
    Public Const JPDATE_NORMAL As String = "gy年M月d日"
    Public Const JPDATE_SLASH As String = "gy/M/d"
    Public Const GGDATE_SLASH As String = "yyyy/MM/dd"
    Public Const GGDATE_NUMBER As String = "yyyyMMdd"
    Public Const TIME_COLON As String = "HH:mm:ss"
    Public Const TIME_NUMBER As String = "HHmmss"
    Public Const TIMES_COLON As String = "HH:mm"
    Public Const TIMES_NUMBER As String = "HHmm"
#End Region

#Region "エラーメッセージ"
    '================================================================================
    '   バルーンメッセージ
    '================================================================================

    Public Const errMsgBusyBallon As String = "ビジーなためキャンセルされました"

    Public Const errMsgTxBaloon As String = _
                 "【送信先】へアクセスできませんでした。"

    Public Const strRcvErrMsg As String = _
    "【受信元】へアクセスできませんでした。"
    Public Const strPingErrMsg As String = _
    "サーバへPINGがＮＧ。"

    Public Const errMsgPingToServer As String = _
        "サーバへのPINGが通りませんでした。"

    Public Const errMsgLoopbackPingBloon As String = _
        "自端末への PING が通りませんでした。"

    '================================================================================
    '   ログメッセージ
    '================================================================================
    Public Const errMsgLoopbackPingLog As String = _
        "自身への PING がＮＧ。IPアドレス = 127.0.0.1"

    Public Const errMsgInconsistent As String = _
        "受信した投票情報に不整合な投票情報が含まれています。" & vbCrLf & _
        "詳細はログを確認して下さい。"
#End Region

#Region "変数定義"

    ''' <summary>
    ''' myAppPath holds the executing assembly's location and myWorkPlace its directory; the log
    ''' file is created in myWorkPlace.
    ''' </summary>
    Public myAppPath, myWorkPlace As String
    Public Form1Showed As Boolean = False

    Public logFileName As String = String.Empty
    Public dwnZipPath As String
    ''' <summary>
    ''' Holds only the date part of the start time; makeLogFile builds the log name from it, so one
    ''' run keeps the same log file even past midnight.
    ''' </summary>
    Public executDay As Date  'システム動作日付
    Public dtTxDateTime As Date   '送信時刻
    Public clsMDB As clsOperateMDB
    Public dataSourceMDB As String
    Public mDatabase As clsOperateMDB
    ''' <summary>
    ''' A single shared result table: each query in Main and 執行日取得 replaces it, so a value must be
    ''' read before the next query runs.
    ''' </summary>
    Public mDataTable As New DataTable

    Public TouhyokuCode As String = String.Empty
    Public TouhyokuCodeKeta As Integer
    Public strVotingDay As String = String.Empty
    Public MySql As String = String.Empty

    Public wFileName As String = String.Empty
    ''' <summary>
    ''' A snapshot taken once in Main, so adapters that come up later are not in it.
    ''' </summary>
    Public nis As NetworkInterface()            'ネットワークインターフェース
    Public exeFileMap As New ExeConfigurationFileMap
    Public config As Configuration = Nothing        '自身のコンフィグ
    Public curNetworkName As String = String.Empty      'CurrentNetworkName
    Public curNetworkAdapter As String = String.Empty 'CurrentNetworkAdapter
    ''' <summary>
    ''' Parallel arrays filled by Main, where entry i of each describes the same adapter. They start
    ''' empty (upper bound -1) and index 0 is never filled, so two usable adapters give an upper
    ''' bound of 2.
    ''' </summary>
    Public tblNetworkName(-1) As String
    Public tblNetworkAdapter(-1) As String
    Public strteraConfig As String = String.Empty

    ''' <summary>
    ''' Read from NetworkSentaku; checkSetData treats -1 as unset and 0 as a choice that needs no
    ''' adapter name.
    ''' </summary>
    Public intSentaku As Integer = 0    '課題No.120 ネットワーク選択
    Public strSentaku As String = String.Empty

    Public strAdrSend As String = String.Empty
    Public strAdrRcv As String = String.Empty

    ''' <summary>
    ''' The text from config plus its value in milliseconds; Main converts TxInterval from minutes
    ''' and RetryInterval from seconds.
    ''' </summary>
    Public strFtpTxInterval As String = String.Empty
    Public intFtpTxInterval As Integer = 0

    Public strFtpRetryInterval As String = String.Empty
    Public intFtpRetryInterval As Integer = 0

    Public bBusyFlag As Boolean = False

    Public ZipFileName As String = String.Empty
    Public CsvFileName As String = String.Empty
    Public DwnFileName As String = String.Empty
    Public DwnFullFileName As String = String.Empty
    Public IDNumberList(-1) As ULong

    ''' <summary>
    ''' Main replaces both with the FtpUser and FtpPass keys of the config file.
    ''' </summary>
    Public FtpUserName As String = "ftpuser"
    Public FtpPassword As String = "FTP_PASSWORD_PLACEHOLDER"
    ''' <summary>
    ''' Main fills this from 汎用マスタ, with a fixed fallback when no row matches.
    ''' </summary>
    Public ZipPassword As String = String.Empty

    Public bRetFTP送信 As Boolean = False
    Public objPing As Ping = Nothing

    Public intPingRetryMax As Integer = 4
    Public intTXResponceCode As Integer = 0
    Public intRcvResponceCode As Integer = 0

    Public intRetryFlg As Integer = 0       '0:実施中 10:リトライ中

    Public manualTxMode As Boolean = False
    ''' <summary>
    ''' Created first thing in Main, before any other startup step.
    ''' </summary>
    Public instScmTransmit As ScmTransmit = Nothing

#End Region

#Region "データ型"
    Public Enum データ型enum
        文字列型 = 0
        数値型 = 1
        日付型 = 2
        MDB日付型 = 3
        MDB日時型 = 4
    End Enum
#End Region

    ''' <summary>
    ''' Runs the whole startup in order and returns only after Form1 closes, because ShowDialog
    ''' blocks; each failed check shows a message and ends the process with End.
    ''' </summary>
    Public Sub Main()
        Cursor.Current = Cursors.WaitCursor
        instScmTransmit = New ScmTransmit()

        Dim bRet As Boolean
        Dim procName As String

        procName = Process.GetCurrentProcess.ProcessName

        ' GetProcessesByName includes this process, so an upper bound above 0 means another copy
        ' is already running, and this one exits.
        If Process.GetProcessesByName(procName).GetUpperBound(0) > 0 Then
            End
        End If
        ' タスクマネージャから起動コマンドましたに起動ファイル名を入れて起動すると、
        ' 自分へのパスがフルパスになってしまうことがあるので正規のパスを取得する
        myAppPath = Assembly.GetExecutingAssembly.Location
        myWorkPlace = My.Application.Info.DirectoryPath     'ワークプレース取得

        Dim nowDateTime As Date = Now
        executDay = nowDateTime.Date    '執行日時(遡り日)キー取得

        ' Must come before any logput call, because logput opens logFileName, which stays empty
        ' until this runs; it also needs myWorkPlace and executDay, which are set above.
        makeLogFile() '1日ひとつのログファイルを作ることにする。

        nis = NetworkInterface.GetAllNetworkInterfaces
        Dim i As Integer = 0
        ' Only adapters that are up and are neither loopback nor tunnel are kept; i is incremented
        ' before each ReDim, so the first match lands at index 1.
        For Each ni In nis
            If ni.OperationalStatus = OperationalStatus.Up Then

                '1を加算してる理由は"未選択"を含めるため
                If ni.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso _
                   ni.NetworkInterfaceType <> NetworkInterfaceType.Tunnel Then
                    i = i + 1
                    ReDim Preserve tblNetworkName(i)
                    tblNetworkName(i) = ni.Name
                    ReDim Preserve tblNetworkAdapter(i)
                    tblNetworkAdapter(i) = ni.Description

                End If
            End If
        Next

        '自身のapp.configファイルのロケーションを得る
        Dim strExeConfigCurrent As String = AppDomain.CurrentDomain.GetData("APP_CONFIG_FILE").ToString

        ' The config file is looked up beside the executable under a fixed name, whatever name the
        ' running assembly has.
        wFileName = My.Application.Info.DirectoryPath & "\SynchroClient.exe.config"

        If My.Computer.FileSystem.FileExists(wFileName) = False Then
            MessageBox.Show("[SynchroClient.exe.config]ファイルが見つかりませんでした。" & vbCrLf & _
                "終了します。", _
            "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            strExeConfigCurrent = "[SynchroClient.exe.config]ファイルが見つかりませんでした。"
            logput(strExeConfigCurrent)
            End
        End If

        ' Redirecting APP_CONFIG_FILE makes later default configuration reads use the same file
        ' that config is opened from below.
        If strExeConfigCurrent <> wFileName Then
            'アプリケーション設定ファイルのロケーションを変更する
            AppDomain.CurrentDomain.SetData("APP_CONFIG_FILE", wFileName)
        End If

        exeFileMap.ExeConfigFilename = wFileName
        ' Every setting comes from this mapped Configuration; each AppSettings key read below has
        ' to exist in the file, since its Value is read directly.
        config = ConfigurationManager.OpenMappedExeConfiguration( _
                        exeFileMap, _
                        ConfigurationUserLevel.None)

        '自身のコンフィグから値取得
        strSentaku = config.AppSettings.Settings("NetworkSentaku").Value
        ' An empty NetworkSentaku leaves intSentaku at its initial 0.
        If strSentaku.Length > 0 Then
            intSentaku = CInt(config.AppSettings.Settings("NetworkSentaku").Value)
        End If
        curNetworkName = config.AppSettings.Settings("NetworkName").Value
        curNetworkAdapter = config.AppSettings.Settings("NetworkAdapter").Value

        strAdrSend = config.AppSettings.Settings("AdrSend").Value
        If strAdrSend.Length > 0 Then
            ' Only the part before the first slash is pinged, so an address without a slash yields
            ' an empty ping target.
            strAdrPing = getPingIPadr(strAdrSend)
        Else
            strAdrPing = String.Empty
        End If

        strAdrRcv = config.AppSettings.Settings("AdrRcv").Value
        If strAdrRcv.Length > 0 Then
            strJusinAdrPing = getPingIPadr(strAdrRcv)
        Else
            strJusinAdrPing = String.Empty
        End If

        strFtpTxInterval = config.AppSettings.Settings("TxInterval").Value
        If strFtpTxInterval.Length > 0 Then
            ' Val reads the leading number, so "5" minutes becomes 300000 ms and "1.5" becomes
            ' 90000; text with no leading number gives 0.
            intFtpTxInterval = CInt(Val(strFtpTxInterval) * 60000)
        End If

        strFtpRetryInterval = config.AppSettings.Settings("RetryInterval").Value
        If strFtpRetryInterval.Length > 0 Then
            ' Converts seconds to milliseconds, so "30" becomes 30000; the ping interval below
            ' takes the same value.
            intFtpRetryInterval = CInt(Val(strFtpRetryInterval) * 1000)
        End If
        intPingInterval = intFtpRetryInterval

        'Ftp情報
        FtpUserName = config.AppSettings.Settings("FtpUser").Value
        FtpPassword = config.AppSettings.Settings("FtpPass").Value

        strteraConfig = config.AppSettings.Settings("SolrorenConfig").Value

        ' checkSetData tests the fields just loaded, so any field it checks must be read before
        ' this line.
        bRet = checkSetData() ' 必要な設定がすべて存在するか確認する

        If bRet = False Then
            ' 必要な設定が一つでも存在しない場合、パターン設定ダイアログ表示
            If System.Windows.Forms.DialogResult.OK = DlgSet.ShowDialog() Then
                If bSystemEndFlg = True Then
                    Form1.NotifyIcon1.Dispose()
                    End
                End If
                'コンフィグファイルから設定値の読み込み
                intSentaku = CInt(config.AppSettings.Settings("NetworkSentaku").Value)
                curNetworkName = config.AppSettings.Settings("NetworkName").Value
                curNetworkAdapter = config.AppSettings.Settings("NetworkAdapter").Value

                strAdrSend = config.AppSettings.Settings("AdrSend").Value
                If strAdrSend.Length > 0 Then
                    strAdrPing = getPingIPadr(strAdrSend)
                Else
                    strAdrPing = String.Empty
                End If

                strAdrRcv = config.AppSettings.Settings("AdrRcv").Value
                If strAdrRcv.Length > 0 Then
                    strJusinAdrPing = getPingIPadr(strAdrRcv)
                Else
                    strJusinAdrPing = String.Empty
                End If

                strFtpTxInterval = config.AppSettings.Settings("TxInterval").Value

                intFtpTxInterval = CInt(Val(strFtpTxInterval) * 60000)

                strFtpRetryInterval = config.AppSettings.Settings("RetryInterval").Value

                intFtpRetryInterval = CInt(Val(strFtpRetryInterval) * 1000)
                intPingInterval = intFtpRetryInterval

                'Ftp情報
                FtpUserName = config.AppSettings.Settings("FtpUser").Value
                FtpPassword = config.AppSettings.Settings("FtpPass").Value
                'アダプターが0件ならば終了
                If UBound(tblNetworkAdapter) <= 0 Then
                    If System.Windows.Forms.DialogResult.OK = MessageBox.Show("設定を保存しました。" & vbCrLf & _
                                "有効なネットワークがないので" & vbCrLf & _
                                "シンクロ君クライアントを終了します。", _
                                        "シンクロ君クライアント", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information) Then
                        Form1.NotifyIcon1.Dispose()
                        End
                    End If
                End If
            Else
                Form1.NotifyIcon1.Dispose()
                End
            End If
        End If
        ' Read again from config after any dialog above.
        strteraConfig = config.AppSettings.Settings("SolrorenConfig").Value
        ' The DbKind test calls the throwing getDbKindFromSolrorenT, so an unreadable file or a
        ' missing DbKind key stops Main with an exception rather than a message.
        If strteraConfig.Length > 0 And File.Exists(strteraConfig) Then
            'すべて条件クリア！
            'MDBかどうか調べる
            If getDbKindFromSolrorenT(strteraConfig) = "MDB" Then
            Else
                MessageBox.Show("当日投票システムの接続先ＤＢが「ＭＤＢ」ではありません。" & vbCrLf & _
                                "当日投票システムの接続先ＤＢを「ＭＤＢ」にして下さい。" & vbCrLf & _
                                "終了します。", _
                    "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                logput("当日投票システムの接続先ＤＢが「ＭＤＢ」ではありません。")
                End
            End If
        Else
            MessageBox.Show("当日投票システムのConfigファイルが見つかりませんでした。" & vbCrLf & _
                            "正しいファイルを選択し直して下さい。", _
                    "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DlgSetConfig.ShowDialog()
            ' Startup ends here only when bSystemEndFlg is True after the dialog closes.
            If bSystemEndFlg Then
                MessageBox.Show("システムを終了します。", _
                    "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If
        End If

        Dim ftmTera As New ExeConfigurationFileMap
        ftmTera.ExeConfigFilename = strteraConfig
        Dim config1 As Configuration = ConfigurationManager.OpenMappedExeConfiguration( _
                                    ftmTera, _
                                    ConfigurationUserLevel.None)
        ' The ConnectMdb connection string is parsed only to pull out its Data Source, the MDB
        ' file path that clsMDB opens.
        Dim CSet As ConnectionStringSettings = config1.ConnectionStrings.ConnectionStrings("ConnectMdb")
        Dim Builder As New System.Data.OleDb.OleDbConnectionStringBuilder(CSet.ConnectionString)
        dataSourceMDB = Builder.DataSource
        clsMDB = New clsOperateMDB
        bRet = clsMDB.OpenConnection(dataSourceMDB)
        ' On failure the program writes a log line, disposes the tray icon so it does not stay in
        ' the notification area, and ends.
        If bRet = False Then
            logput("当日投票システムＭＤＢアクセス出来ませんでした。")
            MessageBox.Show("当日投票システムのＭＤＢにアクセス出来ませんでした。" & vbCrLf & _
                            "当日投票システムの接続設定でＭＤＢのパスを設定し直して下さい。" & vbCrLf & _
                            "システムを終了します。", _
                "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Form1.NotifyIcon1.Dispose()
            End
        End If

        '執行日付取得
        Call 執行日取得()

        Dim sqlStr As String

        ' Each query here assumes at least one row, since Rows(0) on an empty table throws; the
        ' first 投票区コード returned becomes TouhyokuCode.
        sqlStr = "SELECT TOP 1 投票区コード FROM 選挙人台帳;"
        mDataTable = clsMDB.GetData(sqlStr)
        TouhyokuCode = mDataTable.Rows(0).Item("投票区コード")

        sqlStr = "SELECT c_ad FROM SENCOM WHERE c_id = '00' AND c_key = '02';"
        mDataTable = clsMDB.GetData(sqlStr)
        ' The c_ad value for c_id '00' and c_key '02' is stored in TouhyokuCodeKeta through an
        ' implicit conversion to Integer.
        TouhyokuCodeKeta = mDataTable.Rows(0).Item("c_ad")

        'ZIPファイル作成時のパスワード取得
        sqlStr = "SELECT * FROM 汎用マスタ WHERE ID = 'WKU00' AND CodeI = 17 AND DataI = 1;"
        ' Only a row with ID WKU00, CodeI 17 and DataI 1 supplies the zip password, taken from its
        ' DataS column.
        mDataTable = clsMDB.GetData(sqlStr)
        If mDataTable.Rows.Count <= 0 Then
            ZipPassword = "ZIP_PASSWORD_PLACEHOLDER"
        Else
            ZipPassword = mDataTable.Rows(0).Item("DataS")
        End If
        ' Releases the connection once the startup reads are done; any later query needs an open
        ' connection again.
        clsMDB.Dispose()

        Cursor.Current = Cursors.Default
        Call logput("起動しました")
        ' Set only after every startup check above has passed.
        ScmCommon.gFlagRegularStart = True
        Form1Showed = True
        Form1.WindowState = FormWindowState.Minimized
        Form1.ShowInTaskbar = False
        ' Shown modal, minimized and out of the taskbar; Main resumes only when Form1 closes.
        Form1.ShowDialog()

    End Sub

    ''' <summary>
    ''' Unlike chkDbKindFromSolrorenT, this lets exceptions from reading the file or from a missing
    ''' DbKind key reach the caller.
    ''' </summary>
    Function getDbKindFromSolrorenT(ByVal pStrConfigFile As String) As String
        Dim strDbKindCheck As String

        Dim ftm As New ExeConfigurationFileMap
        ftm.ExeConfigFilename = pStrConfigFile
        Dim config1 As Configuration = ConfigurationManager.OpenMappedExeConfiguration( _
                                    ftm, _
                                    ConfigurationUserLevel.None)
        ' Returned exactly as stored; Main compares it with "MDB" case-sensitively, so "mdb"
        ' counts as another kind.
        strDbKindCheck = config1.AppSettings.Settings("DbKind").Value
        ftm = Nothing
        Return strDbKindCheck


    End Function

    ''' <summary>
    ''' Returns 0 for MDB, 1 for any other kind, and -1 when the file cannot be read or the key is
    ''' missing.
    ''' </summary>
    Function chkDbKindFromSolrorenT(ByVal pStrConfigFile As String) As Integer
        Dim config1 As Configuration
        Dim ftm As New ExeConfigurationFileMap
        Try

            ftm.ExeConfigFilename = pStrConfigFile
            config1 = ConfigurationManager.OpenMappedExeConfiguration( _
                                        ftm, _
                                        ConfigurationUserLevel.None)

            Dim strDbKindCheck As String = config1.AppSettings.Settings("DbKind").Value

            ftm = Nothing

            ' The comparison is case-sensitive: "MDB" gives 0, while "mdb" or an empty value gives
            ' 1.
            Select Case strDbKindCheck
                Case "MDB"
                    Return 0
            End Select
            Return 1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Cuts an address at its first slash to get the host to ping: "host/dir/sub" gives "host",
    ''' while "host" alone gives an empty string.
    ''' </summary>
    Function getPingIPadr(ByVal pStrIPAdr As String) As String
        Dim retStr As String = String.Empty
        Dim idx As Integer = pStrIPAdr.IndexOf("/")
        If idx >= 0 Then
            retStr = pStrIPAdr.Substring(0, idx)
        End If
        Return retStr
    End Function

    ''' <summary>
    ''' Collects the files that match stPattern in stRootPath first, then depth-first in each
    ''' subfolder, in the order the file system lists them.
    ''' </summary>
    Public Function GetFilesMostDeep(ByVal stRootPath As String, _
                                     ByVal stPattern As String) As String()
        Dim stRet() As String = New String() {}

        Try
            Dim colFiles As New StringCollection

            'ファイル
            For Each stFile As String In System.IO.Directory.GetFiles( _
                    stRootPath, stPattern)
                colFiles.Add(stFile)
            Next

            'サブフォルダ
            For Each stChildFolder As String In System.IO.Directory.GetDirectories( _
                    stRootPath)
                ' A subfolder that fails returns an empty array from its own call, so only its
                ' files are lost and its siblings are kept.
                Dim stFiles() As String = GetFilesMostDeep( _
                    stChildFolder, stPattern)

                If Not stFiles Is Nothing Then
                    colFiles.AddRange(stFiles)
                End If
            Next

            'StringCollection → String型1次元配列
            ReDim stRet(colFiles.Count - 1)
            ' With no matches, Count is 0 and the ReDim above gives an empty array.
            colFiles.CopyTo(stRet, 0)

            Return stRet
        Catch ex As Exception
            ' An error at this level drops everything gathered so far and returns an empty array,
            ' because stRet is filled only after both loops finish.
            Return stRet
        End Try

    End Function

    ''' <summary>
    ''' Runs netsh elevated to enable or disable the named interface and waits for it to finish;
    ''' returns True only when netsh exits with code 0.
    ''' </summary>
    Public Function SwitchNetworkInterface(ByVal pName As String, ByVal pEnabled As Boolean) As Boolean
        ' Quotes inside the name are removed and the whole name is wrapped in quotes, so a name
        ' with spaces reaches netsh as one argument: Local Area Connection becomes "Local Area
        ' Connection".
        pName = """" + Replace(pName, """", "") + """"
        Dim psi As New ProcessStartInfo( _
        "netsh", _
        "interface set interface " + pName + " " + _
        If(pEnabled, "enabled", "disabled"))

        ' RunAs asks for elevation; if the user declines, Start throws instead of this function
        ' returning False.
        psi.Verb = "RunAs"
        psi.WindowStyle = ProcessWindowStyle.Hidden

        Using p As New Process()
            p.StartInfo = psi
            p.Start()
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                logput("ネットワークアダプターの有効/無効切替えに失敗しました")
                Return False
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' True when some adapter's Caption contains pAdapterName and that adapter has IP enabled; the
    ''' search stops at the first such adapter.
    ''' </summary>
    Public Function getIPEnabledNetworkAdapter(ByVal pAdapterName) As Boolean
        Dim Wmi As String = "SELECT * FROM Win32_NetworkAdapterConfiguration"
        Dim Search As New ManagementObjectSearcher(Wmi)
        Dim Result As ManagementObjectCollection = Search.Get
        Dim NA As ManagementObject
        Dim s As String
        Dim retVal As Boolean = False
        For Each NA In Result
            s = NA("Caption")

            ' IndexOf must be above 0, so the name must appear after the first character of
            ' Caption; a Caption that starts with the name does not match.
            If s.IndexOf(pAdapterName) > 0 Then
                If CBool(NA("IPEnabled")) = True Then
                    retVal = True
                    Exit For
                End If
            End If

        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Sets strVotingDay from 選挙情報 and returns True when at least one row exists.
    ''' </summary>
    Public Function 執行日取得() As Boolean
        Dim i As Int16
        Dim votingDays As DateTime() = Nothing

        Dim MySql As String
        Dim vday As String

        '選挙情報から執行日を取得
        MySql = "SELECT 執行日 FROM 選挙情報;"
        mDataTable = clsMDB.GetData(MySql)
        If mDataTable IsNot Nothing AndAlso mDataTable.Rows.Count > 0 Then
            ' With one row, the stored text is used as it is. With several rows, each is parsed as
            ' a date and the earliest wins, so two rows a week apart give the earlier day.
            If mDataTable.Rows.Count = 1 Then
                strVotingDay = mDataTable.Rows(0).Item("執行日")
            Else
                ReDim votingDays(mDataTable.Rows.Count - 1)

                '執行日をソートする
                For i = 0 To mDataTable.Rows.Count - 1
                    vday = mDataTable.Rows(i).Item("執行日")
                    votingDays(i) = DateTime.Parse(vday)
                Next
                Array.Sort(votingDays)
                ' The DateTime is turned into text here in the current culture's format, which can
                ' differ from the stored text used in the single-row case.
                strVotingDay = votingDays(0)
            End If
            Return True
        End If
        ' False when GetData returns Nothing or 選挙情報 has no rows; strVotingDay is then left as it was.
        Return False

    End Function


    Public Sub getNetworkAdapter()
        Dim Wmi As String = "SELECT * FROM Win32_NetworkAdapterConfiguration"
        Dim Search As New ManagementObjectSearcher(Wmi)
        Dim Result As ManagementObjectCollection = Search.Get
        Dim NA As ManagementObject
        Dim s As String
        Dim ip As String

        For Each NA In Result
            s = NA("Caption")

            If s.IndexOf("Broadcom NetLink (TM) Gigabit Ethernet") > 0 Then
            End If
            If NA("IPEnabled") Then
                For Each ip In DirectCast(NA("IPAddress"), String())
                Next
            End If

        Next
    End Sub

    '1日ひとつのログファイル名作成
    Private Sub makeLogFile()

        Dim fs As FileStream = Nothing
        ' The date part comes from ToShortDateString with its slashes removed, so it follows the
        ' current culture; a yyyy/MM/dd short format gives SyncroClientLogyyyyMMdd.txt.
        logFileName = myWorkPlace & "\SyncroClientLog" & executDay.ToShortDateString().Replace("/", "") & ".txt"
        If File.Exists(logFileName) Then 'ファイルある
        Else    'ファイルなし
            Try
                ' Creates an empty file and closes its handle at once, so logput can later open it
                ' for append.
                fs = File.Create(logFileName)
            Finally
                If Not fs Is Nothing Then fs.Close()
            End Try
        End If

    End Sub

    'ログの書き込み
    Public Sub logput(ByVal mes As String)

        ' Each call opens the file, appends one line and closes it, using the system default
        ' encoding; logFileName must already be set by makeLogFile.
        Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(logFileName, True, System.Text.Encoding.Default)
        Dim dtNow As DateTime = DateTime.Now
        Dim sTime As String = dtNow.ToString("yyyy/MM/dd (ddd) HH:mm:ss")

        sw.Write("[" & sTime & "] " & mes + vbCrLf)
        sw.Close()

    End Sub

    ' 必要最低限の設定が揃っているか確認する
    Private Function checkSetData() As Boolean

        ' Returns False at the first missing value: -1 always fails, and the network name and
        ' adapter are required only when intSentaku is not 0.
        If intSentaku = -1 Then
            Return False
        End If

        If curNetworkName.Length = 0 AndAlso intSentaku <> 0 Then
            Return False
        End If

        If curNetworkAdapter.Length = 0 AndAlso intSentaku <> 0 Then
            Return False
        End If

        ' A blank send or receive address, interval, FTP user or FTP password each fails the
        ' check; values are tested only for length, not content.
        If strAdrSend.Length = 0 Then
            Return False
        End If

        If strAdrRcv.Length = 0 Then
            Return False
        End If

        If strFtpTxInterval.Length = 0 Then
            Return False
        End If

        If strFtpRetryInterval.Length = 0 Then
            Return False
        End If

        If FtpUserName.Length = 0 Then
            Return False
        End If

        If FtpPassword.Length = 0 Then
            Return False
        End If

        Return True

    End Function

End Module

Namespace My.Resources
''' <summary>
''' Generated wrapper that loads the SynchroClient.Resources resource set from this assembly.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module Resources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                ' Created on first use and cached in resourceMan for later calls.
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SynchroClient.Resources", GetType(Resources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            ' Nothing by default, in which case lookups use the current thread's UI culture.
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
End Module
End Namespace

Namespace My
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' One synchronized instance serves all callers through Default.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' Settings are saved at shutdown only when the application's save-on-exit option is on.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As MySettings
        Get

#If _MyType = "WindowsForms" Then
                   ' Checked twice, outside and inside the lock, so the Shutdown handler is added
                   ' only once even when several threads read Default at the same time.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
            Return defaultInstance
        End Get
    End Property
End Class
End Namespace

Namespace My
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.SynchroClient.My.MySettings
        Get
            ' My.Settings forwards to the shared Default instance, so every caller sees the same
            ' values.
            Return Global.SynchroClient.My.MySettings.Default
        End Get
    End Property
End Module
End Namespace
