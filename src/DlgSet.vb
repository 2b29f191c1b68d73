' Edits network, transfer and login settings in a dialog and stores them in the shared config
' object. Load fills the adapter list from tblNetworkAdapter behind a placeholder entry, copies
' the current globals into the fields and disables three Form1 menu items; Shown then focuses the
' field chosen by gDlgSetFocusId. OK validates the fields in a fixed order, writes each accepted
' value into config.AppSettings before checking the next, and saves only when all of them pass.
' Cancel asks for confirmation first, and OK and Cancel re-enable the menu items only on their
' final paths. A separate button reads a database location from another config file and loads
' several globals from that database.
Imports System.Configuration

Public Class DlgSet

    Private Sub DlgSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        'オカン起動での多重メニューオープンを禁止するためメニューを使用禁止にする by 2019.12.20
        Form1.設定ToolStripMenuItem.Enabled = False
        ' The items stay disabled until OK succeeds or Cancel is confirmed; every early exit from
        ' those handlers leaves them off.
        Form1.手動送信ToolStripMenuItem.Enabled = False
        Form1.終了ToolStripMenuItem.Enabled = False

        '新しい方法 by 2020.6.18
        cmbNetworkAdapter.DropDownStyle = ComboBoxStyle.DropDownList
        ' Items are added only when the list is empty, so a reopened instance of the form does not
        ' list the adapters twice. Entry 0 is the MISENTAKU placeholder and adapter i lands at
        ' combo index i, which OK_Button_Click relies on when it indexes tblNetworkAdapter and
        ' tblNetworkName by SelectedIndex; the loop starts at 1, so slot 0 of the table is never
        ' shown.
        If cmbNetworkAdapter.Items.Count <= 0 Then
            cmbNetworkAdapter.Items.Add(MISENTAKU)
            For i = 1 To UBound(tblNetworkAdapter)
                cmbNetworkAdapter.Items.Add(tblNetworkAdapter(i))
            Next
        End If
        '新しい方法 by 2020.6.18

        Select Case intSentaku
            ' intSentaku decides the first shown choice: 0 picks the placeholder, -1 leaves the
            ' text blank, and any other value prefers curNetworkAdapter, falling back to the
            ' NetworkAdapter setting when that string is empty.
            Case 0 'VBでアクセス不可（ハードステータスオフかケーブルが接続されれいない
                cmbNetworkAdapter.Text = cmbNetworkAdapter.GetItemText(cmbNetworkAdapter.Items(0))
            Case -1 'VBでアクセス可だけど手動で無効にしているケース
                cmbNetworkAdapter.Text = String.Empty
            Case Else
                If curNetworkAdapter.Length > 0 Then 'NetworkAdapterに異常があるケース by 2020.6.18
                    cmbNetworkAdapter.Text = curNetworkAdapter
                Else 'Iniファイルからセット変更 by 2020.6.18
                    cmbNetworkAdapter.Text = config.AppSettings.Settings("NetworkAdapter").Value
                End If
        End Select

        'Iniファイルからセット
        TxtAdrSend.Text = strAdrSend
        txtAdrRcv.Text = strAdrRcv
        TxtTxTimerVal.Text = strFtpTxInterval
        txtRetryTimerVal.Text = strFtpRetryInterval
        'ユーザー名とパスワードの取得 by 2020.05.01
        txtFtpUser.Text = FtpUserName
        txtFtpPass.Text = FtpPassword

    End Sub

    Private Sub DlgSet_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        '不正データ入力訂正用キー操作の追加 by 2020.6.23
        Select Case gDlgSetFocusId
            ' Values 2 and 3 put the cursor on the send or receive address box so a rejected value
            ' can be corrected; any other value starts at the adapter list.
            Case 2
                TxtAdrSend.Focus()
            Case 3
                txtAdrRcv.Focus()
            Case Else
                cmbNetworkAdapter.Focus()
        End Select
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' ErrFlg receives ChkIPadr's result, so False here means the address was rejected.
        Dim ErrFlg As Boolean
        Dim bln As Boolean
        Dim strIntData As String = System.String.Empty
        Dim iNum As Integer
        Dim curSentaku As Integer 'VBでアクセス可能なネットワークアダプタの選択（どちらかと言うと設定画面が最終結果でいいんだけど・・・ by 2020.6.18
        '初期化
        ErrFlg = False

        ' ビジーならキャンセル
        If bBusyFlag Then
            ' While bBusyFlag is set nothing is validated or written; a balloon is shown on Form1
            ' and the dialog stays open.
            Form1.dispBaloonWindow(errMsgBusyBallon, 1)
            Exit Sub
        End If

        ' カーソル変更    
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        '■ネットワークアドレス
        curSentaku = cmbNetworkAdapter.SelectedIndex

        ' SelectedIndex is -1 when nothing is chosen, 0 for the placeholder and i for adapter i.
        ' For the placeholder, NetworkSentaku becomes 0 and the first real adapter, if there is
        ' one, is recorded; with an empty table the current NetworkName and NetworkAdapter
        ' settings are read into the globals and written back unchanged.
        Select Case curSentaku
            Case 0 ' 未選択

                config.AppSettings.Settings("NetworkSentaku").Value = "0"
                If UBound(tblNetworkName) >= 1 Then
                    config.AppSettings.Settings("NetworkName").Value = tblNetworkName(1)
                    config.AppSettings.Settings("NetworkAdapter").Value = tblNetworkAdapter(1)
                    curNetworkAdapter = tblNetworkAdapter(1)
                Else
                    curNetworkName = config.AppSettings.Settings("NetworkName").Value
                    config.AppSettings.Settings("NetworkName").Value = curNetworkName


                    curNetworkAdapter = config.AppSettings.Settings("NetworkAdapter").Value
                    config.AppSettings.Settings("NetworkAdapter").Value = curNetworkAdapter
                End If
            Case Else
                ' 未選択以外 ' 選択があった場合、_IPAddressName - その他で選択されている可能性あり
                If curSentaku < 0 Then
                    cmbNetworkAdapter.Focus()
                    MessageBox.Show("ネットワークアダプタが未入力です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                    Exit Sub
                End If

                ' A real adapter was picked, so NetworkSentaku is 1 and both tables are read at
                ' the combo's index; for example SelectedIndex 2 stores tblNetworkName(2) and
                ' tblNetworkAdapter(2).
                config.AppSettings.Settings("NetworkSentaku").Value = "1"

                If UBound(tblNetworkName) >= 0 Then
                    config.AppSettings.Settings("NetworkName").Value = tblNetworkName(curSentaku)
                    config.AppSettings.Settings("NetworkAdapter").Value = tblNetworkAdapter(curSentaku)
                    curNetworkAdapter = tblNetworkAdapter(curSentaku)
                Else
                    MessageBox.Show(Me, "有効なネットワークアダプターが選択されていません。" & vbCrLf & _
                                    "「未選択」を選んで登録するか、" & vbCrLf & _
                                    "設定をキャンセルした後シンクロ君を終了し、ネットワークアダプタを有効にしてからシンクロ君を再起動して下さい。" _
                                    , "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' カーソル変更
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                    Exit Sub
                End If

        End Select

        '■送信先ネットワークアドレス
        If TxtAdrSend.Text = String.Empty Then
            TxtAdrSend.Focus()
            MessageBox.Show("送信先アドレスが未入力です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        ' ChkIPadr accepts text with a forward slash and no backslash, so an address must contain
        ' a slash to pass. Each field's setting is assigned as soon as it passes, but nothing
        ' reaches disk until config.Save near the end; after a later rejection the earlier
        ' assignments remain only in the in-memory config.
        ErrFlg = ChkIPadr(TxtAdrSend.Text)
        If ErrFlg = False Then
            TxtAdrSend.Focus()
            MessageBox.Show("送信先アドレスが不正です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        config.AppSettings.Settings("AdrSend").Value = TxtAdrSend.Text


        '■受信元ネットワークアドレス
        If txtAdrRcv.Text = String.Empty Then
            txtAdrRcv.Focus()
            MessageBox.Show("受信元アドレスが未入力です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        ErrFlg = ChkIPadr(txtAdrRcv.Text)
        If ErrFlg = False Then
            txtAdrRcv.Focus()
            MessageBox.Show("受信元アドレスが不正です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        config.AppSettings.Settings("AdrRcv").Value = txtAdrRcv.Text

        '■送信間隔タイマー
        If TxtTxTimerVal.Text = String.Empty Then
            TxtTxTimerVal.Focus()
            MessageBox.Show("送信間隔が未入力です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        strIntData = TxtTxTimerVal.Text
        ' The value must parse as an Integer and be positive: "abc" fails TryParse, "0" or "-5"
        ' parse but are rejected, and "30" is stored as the typed text.
        bln = Integer.TryParse(strIntData, iNum)

        If (bln = False) Then
            TxtTxTimerVal.Focus()
            MessageBox.Show("送信間隔が数字ではありません！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub

        ElseIf (CInt(strIntData) <= 0) Then
            TxtTxTimerVal.Focus()
            MessageBox.Show("送信間隔が不正です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If

        config.AppSettings.Settings("TxInterval").Value = TxtTxTimerVal.Text

        '■リトライ間隔タイマー
        If txtRetryTimerVal.Text = String.Empty Then
            txtRetryTimerVal.Focus()
            MessageBox.Show("リトライ間隔が未入力です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        strIntData = txtRetryTimerVal.Text
        ' Same rule as the send interval: a positive whole number, saved as the original text.
        bln = Integer.TryParse(strIntData, iNum)

        If (bln = False) Then
            txtRetryTimerVal.Focus()
            MessageBox.Show("リトライ間隔が数字ではありません！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        ElseIf (CInt(strIntData) <= 0) Then
            txtRetryTimerVal.Focus()
            MessageBox.Show("リトライ間隔が不正です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If

        config.AppSettings.Settings("RetryInterval").Value = txtRetryTimerVal.Text

        'ここから'ユーザー名とパスワードの取得 by 2020.05.01
        '■ＦＴＰユーザー名チェック
        If txtFtpUser.Text = String.Empty Then
            txtFtpUser.Focus()
            MessageBox.Show("ＦＴＰユーザー名が未入力です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        ' The user name and password are checked only for being non-empty and are stored as typed
        ' under FtpUser and FtpPass.
        config.AppSettings.Settings("FtpUser").Value = txtFtpUser.Text

        '■ＦＴＰパスワードチェック
        If txtFtpPass.Text = String.Empty Then
            txtFtpPass.Focus()
            MessageBox.Show("ＦＴＰパスワードが未入力です！", "ネットワーク設定", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' カーソル変更
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Exit Sub
        End If
        config.AppSettings.Settings("FtpPass").Value = txtFtpPass.Text
        'ここまで

        'コンフィグの保存
        config.Save()

        ' With no real adapter in the table (UBound 0 or less) the menus are re-enabled and
        ' DialogResult is set, but the handler returns without restoring the cursor or calling
        ' Close; the settings were already saved above.
        If UBound(tblNetworkAdapter) <= 0 Then '有効なネットワークアダプタが0ならここで何もしないで抜ける by 2020.6.18
            Form1.設定ToolStripMenuItem.Enabled = True
            Form1.手動送信ToolStripMenuItem.Enabled = True
            Form1.終了ToolStripMenuItem.Enabled = True
            DialogResult = System.Windows.Forms.DialogResult.OK
            Return
        End If
        ' カーソル変更 by 2020.6.18
        System.Windows.Forms.Cursor.Current = Cursors.Default
        'オカン実行での多重起動を禁止するための判定用メニュー by 2019.11.20
        Form1.設定ToolStripMenuItem.Enabled = True
        Form1.手動送信ToolStripMenuItem.Enabled = True
        Form1.終了ToolStripMenuItem.Enabled = True
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()

    End Sub

    Private Function ChkIPadr(ByRef pstrIPadr As String) As Boolean
        Dim iNo As Integer

        iNo = pstrIPadr.IndexOf("\") ' インデックスを調べる
        If iNo >= 0 Then
            Return False
        End If

        iNo = pstrIPadr.IndexOf("/") ' インデックスを調べる
        If iNo >= 0 Then
            Return True
        End If

        Return False

    End Function

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Answering No keeps the dialog open with the menus still disabled; only Yes goes on to
        ' restore them and close.
        If System.Windows.Forms.DialogResult.No = MessageBox.Show("設定をキャンセルしますか？", "ネットワーク設定", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then 'No選択がキャンセルされた場合 by 2020.6.18
            Exit Sub
        End If

        'オカン実行での多重起動を禁止するための判定用メニュー by 2019.11.20
        Form1.設定ToolStripMenuItem.Enabled = True
        Form1.手動送信ToolStripMenuItem.Enabled = True
        Form1.終了ToolStripMenuItem.Enabled = True
        ' An empty adapter table raises bSystemEndFlg, a flag shared with other code, before the
        ' dialog is cancelled.
        If UBound(tblNetworkAdapter) <= 0 Then 'ネットワークに一度もリンクアップしていない場合 by 2020.6.18
            bSystemEndFlg = True
        End If

        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()

    End Sub

    ' Terabbitの設定ボタン
    Private Sub btnTerabbit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTerabbit.Click

        '---------------------------------------------------------------
        '[ Terabbitの設定 ]
        Dim bRet As Boolean = False
        Dim strSQL As String = String.Empty

        ' Terabbit設定
        If DialogResult.OK = DlgSetConfig.ShowDialog() Then

            'teraBBit.config読込
            Dim config2 As System.Configuration.Configuration
            ' This runs only after OK in DlgSetConfig. The file at strteraConfig is opened as a
            ' mapped exe configuration, so its ConnectMdb connection string can be read without
            ' touching this application's own config.
            Dim connsetmap As New ExeConfigurationFileMap()
            connsetmap.ExeConfigFilename = strteraConfig
            config2 = ConfigurationManager.OpenMappedExeConfiguration(connsetmap, ConfigurationUserLevel.None)
            Dim s_mdb As Data.OleDb.OleDbConnectionStringBuilder
            Dim c As System.Configuration.ConnectionStringSettings = config2.ConnectionStrings.ConnectionStrings("ConnectMdb")
            ' The builder parses the OLE DB connection string, and only its DataSource part is
            ' kept as the database path passed to OpenConnection.
            s_mdb = New Data.OleDb.OleDbConnectionStringBuilder(c.ConnectionString)

            ' 当日投票システムを参照するためDB設定を取得
            dataSourceMDB = s_mdb.DataSource

            ' DB接続
            clsMDB = New clsOperateMDB

            ' If the database cannot be opened, the failure is logged, the tray icon on Form1 is
            ' disposed and bSystemEndFlg is raised, and none of the globals below are updated.
            bRet = clsMDB.OpenConnection(dataSourceMDB)
            If bRet = False Then
                logput("当日投票システムＭＤＢが見つかりませんでした")
                ' タスクトレイ終了
                Form1.NotifyIcon1.Dispose()

                bSystemEndFlg = True
                Exit Sub
            End If

            ' [執行日取得]
            ' ZIP圧縮実行時の判定が実行日当日であるため当日を取得
            執行日取得()

            ' 投票区コード取得
            strSQL = "SELECT TOP 1 投票区コード FROM 選挙人台帳;"
            ' Each lookup reads Rows(0) directly, so the 選挙人台帳 and SENCOM queries are expected to
            ' return at least one row; the results land in TouhyokuCode and in TouhyokuCodeKeta,
            ' the latter converted with CInt.
            mDataTable = clsMDB.GetData(strSQL)
            TouhyokuCode = CStr(mDataTable.Rows(0).Item("投票区コード"))

            ' 投票区コード文字数
            strSQL = "SELECT c_ad FROM SENCOM WHERE c_id = '00' AND c_key = '02';"
            mDataTable = clsMDB.GetData(strSQL)
            TouhyokuCodeKeta = CInt(mDataTable.Rows(0).Item("c_ad"))

            '----------------------------------------------------
            '開票速報用パスワード取得
            strSQL = "SELECT * FROM 汎用マスタ WHERE ID = 'WKU00' AND CodeI = 17 AND DataI = 1;"
            mDataTable = clsMDB.GetData(strSQL)

            ' A missing 汎用マスタ row is not an error: ZipPassword then takes a fixed default, and
            ' otherwise it takes the DataS column of the first matching row.
            If mDataTable.Rows.Count <= 0 Then
                ZipPassword = "0634"
            Else
                ZipPassword = CStr(mDataTable.Rows(0).Item("DataS"))
            End If

            ' clsMDB is disposed after the last query and is created again on the next successful
            ' click.
            clsMDB.Dispose()
        End If
    End Sub

End Class
