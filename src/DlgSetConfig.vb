' Lets the user choose a config file path, checks it, and on OK stores it in strteraConfig and the
' SolrorenConfig app setting before closing with DialogResult.OK. Load fills the text box from
' strteraConfig, and the browse button replaces it with an existing file the user picks. An empty
' path or a check result of -1 keeps the dialog open and saves nothing.
Imports System.IO

Public Class DlgSetConfig

    Private Sub DlgSetConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Showing the current value means pressing OK without changes saves the same path again.
        txtConfig.Text = strteraConfig

    End Sub

    Private Sub btn参照_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn参照.Click
        Dim openFD As New OpenFileDialog

        'はじめのファイル名を指定する
        openFD.FileName = "MireniaT.config"
        '初期表示するディレクトリ
        openFD.InitialDirectory = "C:\"
        '[ファイルの種類]に表示される選択肢
        openFD.Filter = "configファイル(*.config)|*.config"
        '[ファイルの種類]ではじめに選択する選択肢を指定する
        openFD.FilterIndex = 2
        'タイトルを設定する
        openFD.Title = "開くファイルを選択してください"
        'ダイアログボックスが閉じる前に、カレントディレクトリを元に戻す
        openFD.RestoreDirectory = True
        '存在しないファイル名が指定された時に警告を表示する
        openFD.CheckFileExists = True
        '存在しないパスが指定された時に警告を表示する
        openFD.CheckPathExists = True

        'ダイアログを表示する
        If openFD.ShowDialog() = DialogResult.OK Then
            txtConfig.Text = openFD.FileName
        End If

        openFD.Dispose()

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Cleared on every click so a True left by an earlier attempt is not kept when this
        ' attempt passes.
        bSystemEndFlg = False

        If txtConfig.Text.Length = 0 Then
            MessageBox.Show("期日前当日投票configファイル名が未入力です！", "期日前当日投票・config設定 ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If File.Exists(txtConfig.Text) Then
            'コンフィグ内容をチェックする
            Select Case chkDbKindFromSolrorenT(txtConfig.Text)
                Case -1
                    MessageBox.Show("指定されたファイルは当日投票システム用の Config ではありません。" & ControlChars.CrLf & _
                                    "再選択して下さい。", "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Case 1
                    MessageBox.Show("当日投票システムの接続先ＤＢが「ＭＤＢ」ではありません。" & ControlChars.CrLf & _
                                    "当日投票システムの接続先ＤＢを「ＭＤＢ」にして下さい。", "シンクロ君クライアント", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    logput("当日投票システムの接続先ＤＢが「ＭＤＢ」ではありません。")
                    ' Unlike -1, this result warns but does not exit, so the path is still saved
                    ' with the flag raised.
                    bSystemEndFlg = True
                Case 0
                    'OK
            End Select

        Else
            Dim result As DialogResult = MessageBox.Show("設定されたファイルは存在しません。" & ControlChars.CrLf & _
                                                         "設定を保存しますか？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.No Then
                Exit Sub
            Else
                ' Answering Yes saves a path that does not exist, with the flag raised.
                bSystemEndFlg = True
            End If

        End If

        strteraConfig = txtConfig.Text
        ' The shared variable and the SolrorenConfig setting are both updated to the same path
        ' before saving.
        config.AppSettings.Settings("SolrorenConfig").Value = strteraConfig
        ' Save writes the changed setting out, so the new path is still there on the next run.
        config.Save()
        MyBase.DialogResult = Windows.Forms.DialogResult.OK
        MyBase.Close()

    End Sub
End Class
