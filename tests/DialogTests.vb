Imports System.IO

Public Class DialogTests
    ''' <summary>
    ''' The steps run in order and depend on each other: a busy refusal, then an empty send address,
    ''' then the cancel question, then a full save. Each refused OK is checked by comparing the
    ''' config file with the text read before any click.
    ''' </summary>
    <Fact> Public Sub DlgSet_OkSavesEveryField_AndRefusesWhenBusyOrASendAddressIsEmpty_CancelAsksFirst()
        Prepare("settings")
        Dim file = config.FilePath
        Dim before = IO.File.ReadAllText(file)
        ' While bBusyFlag is set, OK must write nothing. The flag is cleared right after, so the
        ' later clicks are judged on their fields only.
        bBusyFlag = True
        Ui(Sub()
               SynchroClient.My.MyProject.Forms.DlgSet.Show()
               SynchroClient.My.MyProject.Forms.DlgSet.OK_Button.PerformClick()
           End Sub)
        bBusyFlag = False
        Assert.Equal(before, IO.File.ReadAllText(file))
        Ui(Sub()
               Dim d = SynchroClient.My.MyProject.Forms.DlgSet
               ' Only the send address is emptied, so the single collected message shows that this
               ' check alone refused the save.
               d.TxtAdrSend.Text = ""
               d.OK_Button.PerformClick()
           End Sub)
        Assert.Equal({"送信先アドレスが未入力です！"}, Messages)
        Assert.Equal(before, IO.File.ReadAllText(file))
        ' Answering No to the cancel question must leave DlgSet open, so the function returns
        ' Visible from the UI thread for the assertion.
        Answer = DialogResult.No
        Assert.True(Ui(Function()
                           SynchroClient.My.MyProject.Forms.DlgSet.Cancel_Button.PerformClick()
                           Return SynchroClient.My.MyProject.Forms.DlgSet.Visible
                       End Function))
        ' Answer goes back to OK so the later boxes are accepted. Messages.Last() picks the cancel
        ' question even though the earlier address message is still in the list.
        Answer = DialogResult.OK
        Assert.Equal("設定をキャンセルしますか？", Messages.Last())
        Ui(Sub()
               Dim d = SynchroClient.My.MyProject.Forms.DlgSet
               ' Prepare fills index 0 of the adapter tables with "" and index 1 with a real
               ' interface, so the saved NetworkName and NetworkAdapter can be compared with entry
               ' 1.
               d.cmbNetworkAdapter.SelectedIndex = 1
               d.TxtAdrSend.Text = "127.0.0.1/a" : d.txtAdrRcv.Text = "127.0.0.1/b"
               d.TxtTxTimerVal.Text = "7" : d.txtRetryTimerVal.Text = "9"
               d.txtFtpUser.Text = "u" : d.txtFtpPass.Text = "p"
               d.OK_Button.PerformClick()
           End Sub)
        Dim saved = IO.File.ReadAllText(file)
        For Each kv In {"NetworkSentaku=1", "NetworkName=" & tblNetworkName(1), "NetworkAdapter=" & tblNetworkAdapter(1), "AdrSend=127.0.0.1/a",
                        "AdrRcv=127.0.0.1/b", "TxInterval=7", "RetryInterval=9", "FtpUser=u", "FtpPass=p"}
            Dim p = kv.Split("="c)
            ' Each pair is looked for in the raw config XML in the key="…" value="…" form that
            ' WriteConfig produces.
            Assert.Contains("key=""" & p(0) & """ value=""" & p(1) & """", saved)
        Next
    End Sub

    ''' <summary>
    ''' register shows DlgSetConfig, enters a path and presses OK. It returns whether the dialog is
    ''' still visible: True means the file was refused, False means the dialog closed.
    ''' </summary>
    <Fact> Public Sub DlgSetConfig_KeepsOpenForANonConfig_EndsForNonMdb_AndRereadsTheMdbForAGoodOne()
        Prepare("voting-config")
        Dim notConfig = Path.Combine(SiteDir, "not.config")
        File.WriteAllText(notConfig, "not a config")
        Dim oracle = Path.Combine(SiteDir, "oracle.config")
        ' A copy of the good voting-system config with "MDB" replaced by "ORACLE": still a config,
        ' but it names another database type.
        File.WriteAllText(oracle, File.ReadAllText(strteraConfig).Replace("""MDB""", """ORACLE"""))
        Dim good = strteraConfig
        Dim register = Function(path As String) Ui(Function()
                                                       Dim d = SynchroClient.My.MyProject.Forms.DlgSetConfig
                                                       d.Show()
                                                       d.txtConfig.Text = path
                                                       d.btnOK.PerformClick()
                                                       Return d.Visible
                                                   End Function)
        ' A file that is not a config keeps the dialog open, raises the message and leaves
        ' SolrorenConfig at its previous path.
        Assert.True(register(notConfig))
        Assert.Contains("指定されたファイルは当日投票システム用の Config ではありません。", Messages(0))
        Assert.Equal(good, config.AppSettings.Settings("SolrorenConfig").Value)
        ' The ORACLE config closes the dialog, is stored, and sets bSystemEndFlg.
        Assert.False(register(oracle))
        Assert.True(bSystemEndFlg)
        Assert.Equal(oracle, config.AppSettings.Settings("SolrorenConfig").Value)
        ' DlgSet's button: register the good one, then 執行日, 投票区コード, its length and the ZIP password are read again
        TouhyokuCode = "" : TouhyokuCodeKeta = 0 : ZipPassword = "" : strVotingDay = ""
        ' UiLater is used because btnTerabbit opens DlgSetConfig modally, and Invoke would block
        ' until it closed. DialogShown then waits for it to appear.
        UiLater(Sub()
                    SynchroClient.My.MyProject.Forms.DlgSet.Show()
                    SynchroClient.My.MyProject.Forms.DlgSet.btnTerabbit.PerformClick()
                End Sub)
        Assert.True(DialogShown(Of SynchroClient.DlgSetConfig)())
        Assert.False(register(good))
        ' The values are read again after the test thread's call returns, so the wait is on
        ' ZipPassword before the other values are compared.
        Assert.True(WaitFor(Function() ZipPassword <> ""))
        Assert.False(bSystemEndFlg)
        Assert.Equal(good, config.AppSettings.Settings("SolrorenConfig").Value)
        ' The expected values are the ones Prepare sets. The voting day is today's date, as the
        ' MDB built from mdb.sql gives it.
        Assert.Equal({"001", "3", "zip0634", Date.Today.ToString("yyyy/MM/dd")}, {TouhyokuCode, CStr(TouhyokuCodeKeta), ZipPassword, strVotingDay})
        ' Cancel (with Answer = OK) closes DlgSet, so later tests find it hidden.
        Ui(Sub() SynchroClient.My.MyProject.Forms.DlgSet.Cancel_Button.PerformClick())
    End Sub
End Class
