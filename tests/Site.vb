Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers. Tests run in the test host's own AppDomain (xunit.runner.json): at an AppDomain
''' unload, Mono's WinForms finalizers can hang. One UI thread owns Form1's default instance, as
''' Main's thread does. Prepare lays a fresh site: the stand-in MDB from stubs/mdb.sql, the
''' voting-system config, the program's own config and FTP folders under run/ftp (served by
''' stubs/env.sh), and reads them as Main does. Message boxes are answered with Answer, and their
''' texts kept in Messages.
''' </summary>
Friend Module Site
    ''' <summary>
    ''' The test assembly's folder, which also holds RemoteCaller.exe and each test's site-* folder.
    ''' </summary>
    Public ReadOnly Bin As String = Path.GetDirectoryName(GetType(Site).Assembly.Location)
    ' the program's folder, as the program sees it: the test host's
    Public ReadOnly WorkDir As String = SynchroClient.My.MyProject.Application.Info.DirectoryPath
    ''' <summary>
    ''' The folder four levels above Bin, from which src/App.config, stubs/ and run/ftp are reached.
    ''' </summary>
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(Bin, "../../../.."))
    ''' <summary>
    ''' Written by the UI thread's answerer and read or cleared by tests, so both sides lock it.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Result given to every message box until a test changes it.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.OK
    Public SiteDir, FtpDir, MdbPath As String
    Private invoker As Control
    Private form1Loaded As Boolean
    Public LoadTimer, LoadLog As String

    ''' <summary>
    ''' The first call starts a background STA thread. It creates a control so a handle exists for
    ''' Invoke, starts a 100 ms timer that answers message boxes, then runs a form-less message
    ''' loop. The ready event holds the caller until invoker is set.
    ''' </summary>
    Private Function UiControl() As Control
        If invoker IsNot Nothing Then Return invoker
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Dim c As New Control()
                                c.CreateControl()
                                Dim answerer As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                                AddHandler answerer.Tick, AddressOf AnswerMessageBoxes
                                invoker = c
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.WaitOne()
        Return invoker
    End Function

    ''' <summary>
    ''' Message boxes are found by type name. Their text is read from the non-public msgbox_text
    ''' field, and setting DialogResult closes the modal box with Answer. OpenForms is copied first
    ''' because closing a box changes it.
    ''' </summary>
    Private Sub AnswerMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name.Contains("MessageBox") AndAlso f.Visible Then
                Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                SyncLock Messages
                    Messages.Add(CStr(text.GetValue(f)))
                End SyncLock
                f.DialogResult = Answer
            End If
        Next
    End Sub

    Function Ui(Of T)(f As Func(Of T)) As T
        ' Invoke runs the function on the UI thread and waits, so an exception thrown there
        ' reaches the test.
        Return CType(UiControl().Invoke(f), T)
    End Function

    Sub Ui(a As Action)
        UiControl().Invoke(a)
    End Sub

    Sub UiLater(a As Action)
        ' BeginInvoke returns at once. It is needed when the action opens a modal dialog that
        ' Invoke would wait on.
        UiControl().BeginInvoke(a)
    End Sub

    Function Form1() As SynchroClient.Form1
        ' Read on the UI thread, so the result is that thread's default Form1 and not a new one
        ' for the test thread.
        Return Ui(Function() SynchroClient.My.MyProject.Forms.Form1)
    End Function

    ' Waits until a dialog of type T, shown modally from the UI thread, is on screen.
    Function DialogShown(Of T As Form)() As Boolean
        ' Each poll is itself an Invoke. It is answered while a modal dialog's loop is running on
        ' the UI thread.
        Return WaitFor(Function() Ui(Function() Application.OpenForms.OfType(Of T).Any(Function(d) d.Visible)))
    End Function

    Function CallPrivate(target As Object, name As String) As Object
        ' Finds a non-public instance method with no parameters and runs it on the UI thread,
        ' returning its result boxed.
        Return Ui(Function() target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, Nothing))
    End Function

    Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 40) As Boolean
        Dim limit = Date.Now.AddSeconds(seconds)
        ' The condition is tested before the limit, so one already true returns at once. After
        ' that it is polled every 100 ms, for 40 s by default.
        Do Until condition()
            If Date.Now > limit Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    Function LogText() As String
        If Not File.Exists(logFileName) Then Return ""
        ' FileShare.ReadWrite lets the log be read while the program still has it open for
        ' writing.
        Using fs As New FileStream(logFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(fs)
            Return r.ReadToEnd()
        End Using
    End Function

    Function Query(sql As String, ParamArray values As Object()) As DataTable
        Using cn As New SqliteConnection("Data Source=" & MdbPath), cmd As New SqliteCommand(sql, cn), da As New SqliteDataAdapter(cmd)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim t As New DataTable
            da.Fill(t)
            Return t
        End Using
    End Function

    ' Writes the program's config (src/App.config with these settings) into dir and returns its path.
    Function WriteConfig(dir As String, settings As Dictionary(Of String, String)) As String
        Dim file = Path.Combine(dir, "SynchroClient.exe.config")
        Dim text = IO.File.ReadAllText(Path.Combine(Root, "src/App.config"))
        For Each kv In settings
            ' Only keys whose value is empty in App.config are filled in. A key with a non-empty
            ' template value keeps it.
            text = text.Replace("key=""" & kv.Key & """ value=""""", "key=""" & kv.Key & """ value=""" & kv.Value & """")
        Next
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    Function Settings() As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {
            {"NetworkSentaku", "0"}, {"AdrSend", "127.0.0.1/" & FtpDir & "/send"}, {"AdrRcv", "127.0.0.1/" & FtpDir & "/rcv"},
            {"TxInterval", "1"}, {"RetryInterval", "1"}, {"FtpUser", "synchro"}, {"FtpPass", "synchro"},
            {"SolrorenConfig", Path.Combine(SiteDir, "voting-system.config")}}
    End Function

    Function FtpFolder(name As String) As String
        ' With "" this gives the test's whole FTP folder, which Prepare deletes.
        Return Path.Combine(Root, "run/ftp", FtpDir, name)
    End Function

    Sub Prepare(name As String)
        ' The timer is stopped first so no tick runs while the site's files are replaced.
        If form1Loaded Then Ui(Sub() Form1().TimerTransmit.Enabled = False)
        SiteDir = Path.Combine(Bin, "site-" & name)
        FtpDir = "test-" & name
        If Directory.Exists(SiteDir) Then Directory.Delete(SiteDir, True)
        If Directory.Exists(FtpFolder("")) Then Directory.Delete(FtpFolder(""), True)
        Directory.CreateDirectory(SiteDir)
        Directory.CreateDirectory(FtpFolder("send"))
        Directory.CreateDirectory(FtpFolder("rcv/backup"))
        ' CSV and zip files left in the program folder by an earlier test are removed.
        For Each f In Directory.GetFiles(WorkDir, "*.csv").Concat(Directory.GetFiles(WorkDir, "*.zip"))
            File.Delete(f)
        Next
        MdbPath = Path.Combine(SiteDir, "voting.mdb")
        ' The whole mdb.sql script is run by a single ExecuteNonQuery into a new SQLite file at
        ' MdbPath.
        Using cn As New SqliteConnection("Data Source=" & MdbPath), cmd As New SqliteCommand(File.ReadAllText(Path.Combine(Root, "stubs/mdb.sql")), cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        File.WriteAllText(Path.Combine(SiteDir, "voting-system.config"),
                          File.ReadAllText(Path.Combine(Root, "stubs/voting-system.config")).Replace("MDB_PATH", MdbPath))
        ' what Main sets
        myWorkPlace = WorkDir
        Environment.CurrentDirectory = WorkDir
        ' One ScmTransmit is created and kept for all tests.
        If instScmTransmit Is Nothing Then instScmTransmit = New ScmTransmit()
        logFileName = Path.Combine(SiteDir, "log.txt")
        Dim map As New ExeConfigurationFileMap With {.ExeConfigFilename = WriteConfig(SiteDir, Settings())}
        config = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)
        strteraConfig = Path.Combine(SiteDir, "voting-system.config")
        dataSourceMDB = MdbPath
        ' The MDB is opened only for 執行日取得 to read the voting day, then disposed.
        clsMDB = New clsOperateMDB
        clsMDB.OpenConnection(MdbPath)
        執行日取得()
        clsMDB.Dispose()
        TouhyokuCode = "001"
        TouhyokuCodeKeta = 3
        ZipPassword = "zip0634"
        ' First throws if no interface other than loopback is up. Index 0 of both tables stays "",
        ' so index 1 is the one choice.
        Dim up = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().First(
            Function(n) n.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up AndAlso
                        n.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Loopback)
        tblNetworkName = {"", up.Name}
        tblNetworkAdapter = {"", up.Description}
        ' Flags left by an earlier test are reset.
        bBusyFlag = False
        manualTxMode = False
        bSystemEndFlg = False
        SyncLock Messages
            Messages.Clear()
        End SyncLock
        ' Form1 reloads its settings from the newly mapped config.
        Ui(Sub() Form1().config読出し())
    End Sub

    ' Form1 shown once, as Main shows it: Form1_Load runs the connection check, the timer and the service.
    Sub LoadForm1(name As String)
        ' Form1 is shown only once per run. The timer state and log are captured right then,
        ' because later Prepare calls replace the log and stop the timer.
        Prepare(name)
        If Not form1Loaded Then
            Ui(Sub()
                   Form1().Show()
                   LoadTimer = Form1().TimerTransmit.Enabled & " " & Form1().TimerTransmit.Interval
               End Sub)
            LoadLog = LogText()
            form1Loaded = True
        End If
    End Sub

    ' A received CSV line in 投票情報's column order.
    Function CsvRow(no As Integer, state As String, place As String, sent As Date) As String
        ' f(57) gives 58 fields. Unset ones are Nothing and are joined as "". Field 2 is the
        ' voting day and field 53 is the sent time.
        Dim f(57) As String
        f(0) = CStr(no) : f(1) = "1" : f(2) = strVotingDay : f(3) = "1" : f(4) = "1"
        f(7) = state : f(14) = place : f(53) = sent.ToString("yyyy/MM/dd HH:mm:ss") : f(57) = "B" & no
        Return String.Join(",", f.Select(Function(s) If(s, "")))
    End Function
End Module
