''' <summary>
''' Shared module of global settings and helper routines for a data-sending program. Connection
''' settings (CSV paths, FTP, RAS, TCP) sit in public structure variables that other code reads,
''' such as the FTP upload in ScmTransmit. Single values are read from the INI file named by
''' dIniFilePath, so that path must be set before ReadINIFile is called. The file and folder checks
''' go through the late-bound dFSObject and answer False when that call raises an error. The message
''' helpers fall back to cAppTitle when no caption is given, and ShowWindow switches a window's
''' topmost state through user32.
''' </summary>
Module ScmCommon

#Region "定数"
    ' ハンドルを設定する際に使います
    Private Const HWND_BOTTOM As Integer = 1
    Private Const HWND_TOP As Integer = 0
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2

    ' 大きさ／位置を設定する際に使います
    Private Const SWP_NOMOVE As Integer = &H2
    ''' <summary>
    ''' These are combined with Or so that SetWindowPos changes only the Z-order and ignores the
    ''' zero position and size passed with them.
    ''' </summary>
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_NOSIZE As Integer = &H1

    '判断_TIME
    Public Const cSenkyoTypeAll As Short = 99    '選挙種別(すべて)=99
    '判断_LOCATINO_TYPE
    Public Const cFormatDateDB = "eemmdd"

    Public Const cTimeAllDB As Short = 99        '時刻(すべて)=99

    '----- 和暦テーブル(日付表示文字列作成用) -----
    '和暦・元号テーブルの定義
    Public FormatGG As System.Globalization.DateTimeFormatInfo
    Public FormatJP As System.Globalization.DateTimeFormatInfo
    Public cNullDate As Date = System.DateTime.MinValue
    Public gFlagRegularStart As Boolean
    Public gFlagConnect As Boolean
    Public gUseConnectName As String

#End Region

#Region "列挙/構造定義"
    '選挙状態関連
    '都道府県/候補者
    Public Enum enmCityType
        CITY_NONE = 0
        CITY_SOLTETIA = 1
        CITY_VELROREN = 2
        CITY_OBTERA = 3
        CITY_GARDEZA = 4
    End Enum
    Public Structure typCsvSetting
        Dim LocalPath As String
        Dim ServerPath As String
    End Structure
    ''' <summary>
    ''' Address, User and Password are copied into the ftp URI that ScmTransmit.ftpTransmit_Put
    ''' builds for each upload.
    ''' </summary>
    Public Structure typFtpSetting
        Dim TxType As Int16
        Dim Address As String
        Dim User As String
        Dim Password As String
    End Structure
    Public Structure typRasSetting
        Dim ConnectName As String
        Dim User As String
        Dim Password As String
    End Structure
    Public Structure typTcpSetting
        Dim Address As String
        Dim Port As Integer
        Dim CodeWard As String
    End Structure
#End Region

#Region "変数定義"
    Public gFlagUseMessage As Boolean
    Public gCityType As ScmCommon.enmCityType
    Public gCsv As typCsvSetting
    Public gFtp As typFtpSetting
    Public gRas As typRasSetting
    Public gTcp As typTcpSetting
    ''' <summary>
    ''' A VB array bound gives twelve slots, indices 0 to 11.
    ''' </summary>
    Public wSetting(11) As String

    Public valFTPRcvTryCnt As Short
    Public valFTPRcvTimeout As Short
    Public dIniFilePath As String
    Private dFSObject As Object
    ''' <summary>起動パス</summary>
    Public wAppPath As String

#End Region

#Region "定数定義（総合選挙管理システム固有）"
    Public Const cAppTitle As String = "データ送信"
    Public Const cIniFileName As String = "Landefen.ini"
    Public Const cKeyDSNSystem As String = "Kaihyo"
    Public Const cIndexDSNSystem As Short = 1

    '共通選挙制御関連
    Public Const cPingTimeoutDef As Integer = 2000             'PINGタイムアウト
    Public Const cPingTryCountDef As Short = 1                '再試行回数
    Public Const cPingCheckDef As Short = 300                 'サーバ定期死活監視間隔
    Public Const cTcpPort As Integer = 7                     'TCPポート番号（echo）
    '個別選挙制御関連
    Public Const cPingTimeoutMax As Integer = 65535
    Public Const cPingTryCountMax As Short = 32767
    Public Const cPingCheckMax As Short = 3600
#End Region

#Region "関数定義（総合選挙管理システム固有）"
    ' メッセージボックス表示
    Private Declare Function MessageBox Lib "user32" Alias "MessageBoxA" (ByVal hWnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Integer) As Integer
    ' アクティブ化
    Private Declare Function SetActiveWindow Lib "user32" (ByVal hWnd As Integer) As Integer
    ' 最前面へ移動
    Private Declare Function SetWindowPos Lib "user32" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' 処理名　：指定パスファイルの存在確認
    ' 機能　　：
    ' 備考　　：
    '
    ' 作成日　：1996.03.07
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function GetExistingFile(ByRef Path As String) As Boolean
        ' With Resume Next, an error from the late-bound call leaves the assignment undone, and
        ' the Err check then forces False.
        On Error Resume Next

        GetExistingFile = dFSObject.FileExists(Path)
        If Err.Number <> 0 Then
            GetExistingFile = False
        End If
        On Error GoTo 0

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' 処理名　：指定パスフォルダの存在確認
    ' 機能　　：
    ' 備考　　：
    '
    ' 作成日　：1996.03.08
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function GetExistingFolder(ByRef Path As String) As Boolean
        ' Works like GetExistingFile, but for folders.
        On Error Resume Next

        GetExistingFolder = dFSObject.FolderExists(Path)
        If Err.Number <> 0 Then
            GetExistingFolder = False
        End If
        On Error GoTo 0

    End Function

#Region "共通選挙管理／地域独自DLL"
    'INIファイルを読み込む
    Public Function ReadINIFile(ByRef Package As Boolean, ByRef Section As String, ByRef Entry As String) As String
        Dim Temporary As String
        Dim Value As String

        ' The buffer starts as 255 null characters, so the first null after the copied value marks
        ' its end. For example, "C:\data  " followed by nulls becomes "C:\data" once it is cut and
        ' trimmed.
        Temporary = New String(vbNullChar, 255)
        GetPrivateProfileString(Section, Entry, "", Temporary, Len(Temporary) + 1, dIniFilePath)
        ' The API stops the value at the first vbNullChar. A missing entry gives "", which is the
        ' default passed in.
        Value = Trim(Left(Temporary, InStr(Temporary, vbNullChar, CompareMethod.Binary) - 1))
        Return Value

    End Function

#End Region

    'システムDBの読み込み
    Public Function ReadSystemDB(ByRef SqlString As String, ByRef Index As Short, ByRef ErrorPrompt As String, Optional ByRef FlagShowError As Boolean = True) As Boolean
        ' The result starts as True, and the handler label follows at once, so the error branch
        ' runs only if Err is already set. That branch shows ErrorPrompt, with the error text
        ' added by ShowErrorMessage, only when FlagShowError is True, and it returns False.
        ReadSystemDB = True
        On Error GoTo ErrorHandler
ErrorHandler:
        If Err.Number <> 0 Or Not ReadSystemDB Then
            If FlagShowError Then
                ShowErrorMessage(ErrorPrompt, "", MsgBoxStyle.Exclamation)
            End If
            ReadSystemDB = False
        End If
        On Error GoTo 0
    End Function

    'コントロールのIMEを再設定
    Public Sub ReSetControlIME(ByRef pForm As System.Windows.Forms.Form)
        On Error GoTo 0
        Dim i As Integer
        Dim ctlName As String
        With pForm
            ' Only the form's direct Controls are visited, so controls nested in containers keep
            ' their IME mode. Names starting with "cmb" or "txt" get NoControl. An error on one
            ' control jumps to NextControl, so the loop goes on with the next index.
            For i = 0 To .Controls.Count - 1
                On Error GoTo NextControl
                ctlName = .Controls(i).Name
                Select Case Left(ctlName, 3)
                    Case "cmb", "txt"
                        .Controls(i).ImeMode = ImeMode.NoControl
                End Select
NextControl:
                On Error GoTo 0
            Next i
        End With
    End Sub

    'エラーメッセージ表示
    Public Sub ShowErrorMessage(ByRef Prompt As String, Optional ByRef Title As String = "", Optional ByRef Icon As Integer = MsgBoxStyle.Exclamation)
        Dim msg As String = Prompt
        ' A pending error's description is added under the prompt. For example, "接続失敗" with an
        ' error pending gives "接続失敗", a line break, then that error's description. With an empty
        ' prompt, only the description is shown.
        If Err.Number <> 0 Then
            If msg <> "" Then
                msg = msg & vbCrLf
            End If
            msg = msg & Err.Description
        End If
        Dim caption As String = Title
        If caption = "" Then
            caption = cAppTitle
        End If
        ' Icon is added to OKOnly (0); the default is the exclamation icon.
        MsgBox(msg, MsgBoxStyle.OKOnly + Icon, caption)
    End Sub

    'エラーメッセージ表示（起動時登録エラー）
    Public Sub ShowErrorMessageReg(ByRef Prompt As String)
        Dim msg As String = "データ送信機能が使用できません。"
        If Prompt <> "" Then
            msg = msg & vbCrLf & Prompt
        End If
        ' This calls user32 directly with a zero owner handle, so the box has no parent form.
        ' MsgBoxStyle.Critical gives the same value as the Win32 error icon flag. The fixed lead
        ' text always comes first.
        MessageBox(0, msg, cAppTitle, MsgBoxStyle.Critical)
    End Sub

    'メッセージ表示
    Public Sub ShowMessage(ByRef Prompt As String, Optional ByRef Title As String = "")
        Dim caption As String = Title
        If caption = "" Then
            caption = cAppTitle
        End If
        MsgBox(Prompt, MsgBoxStyle.Information, caption)
    End Sub

    '起動時エラーメッセージ表示
    Private Sub ShowStartUpErrorMessage(ByRef Prompt As String)
        ' Because this goes through ShowErrorMessage, any pending Err description is also added
        ' under the prompt.
        ShowErrorMessage("データ送信機能は使用できません。" & vbCrLf & Prompt, cAppTitle, MsgBoxStyle.Critical)
    End Sub

    'ウィンドウを最前面に設定／解除
    Public Sub ShowWindow(ByRef hWnd As Integer, ByRef FlagSet As Boolean)
        If FlagSet Then
            ' HWND_TOPMOST (-1) pins the window above non-topmost windows before it is activated.
            ' The Else branch passes HWND_NOTOPMOST (-2) to release it without activating it.
            SetWindowPos(hWnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
            SetActiveWindow(hWnd)
        Else
            SetWindowPos(hWnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
        End If
    End Sub

#End Region

End Module
