' Gathers the application's shared declarations in one module. These are Win32 imports and the
' message, window-position and menu constants used with them, INI and version file names, and
' record structures for environment settings, counting districts, reader devices, results and
' export parameters. Every structure that holds arrays has an Initialize method that sizes those
' arrays. Until it is called they are Nothing, because VBFixedArray only describes a layout for VB
' file I/O and allocates nothing. Public fields such as ReportPath, LimitProc, PrnCustom and
' PrnCustomCnt are globals visible to the whole project.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Module ComDef
    ''' <summary>
    ''' Used as SizeConst for WIN32_FIND_DATA.cFileName, so the marshaller reserves 260 characters,
    ''' matching the fixed name buffer that FindFirstFile and FindNextFile fill.
    ''' </summary>
    Public Const MAX_PATH As Short = 260

    ''' <summary>
    ''' Values for the wEnable argument of EnableMenuItem. Used with SC_CLOSE and the handle from
    ''' GetSystemMenu, 0 enables a window's Close item and 2 disables it.
    ''' </summary>
    Public Const MF_ENABLED = &H0
    Public Const MF_DISABLED = &H2
    Public ReportPath As String
    Public Const SC_CLOSE = &HF060

	''' <summary>
	''' Bare file names with no folder. The profile APIs declared below look for a name without a
	''' path in the Windows folder, so callers must combine these with a directory.
	''' </summary>
	Public Const ConfigFile As String = "SynchroClient.exe.config"
	Public Const VerFile As String = "Version.ini"

	Public Const TOHA_MASK As Short = 1000
	Public Const AppName = "テラック選挙管理システム"
	Public Const VK_TAB As Short = &H9S

    Public LimitProc As Boolean

    ''' <summary>
    ''' ANSI import: the caller passes a String already padded to nSize characters, the API writes
    ''' the folder into it and returns the length written, so the result is cut to that length; a
    ''' return above nSize means the buffer was too small.
    ''' </summary>
    Public Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
	Public Structure EnvData
		Dim 都道府県コード As String
		Dim 都道府県名 As String
		Dim 都道府県 As String
		Dim 郡市名 As String
		Dim 郡市 As String
		Dim 区町村名 As String
		Dim 区町村 As String
		Dim パスワード As String
		Dim CommPort As Short
		Dim 速報編集 As Short
		Dim 届出帳票 As Short
		<VBFixedArray(9)> Dim 票束() As Integer
		Dim 票束編集 As Short
		Dim 委員長 As String
		Dim 事務局長 As String
        Dim 出力ファイル名 As String
        Dim 選挙コード付加 As Short
        Dim 参院選付表 As Short
        Dim その他無効票 As Short
        Dim 五十音連番印字 As Short
        Dim 按分総数小数印字 As Short
        Dim 票種印字 As Short
        '2009
        Dim 開票率端数処理区分 As Short
        Dim 無効投票率端数処理区分 As Short
        Dim 得票率端数処理区分 As Short
        Dim 投票率端数処理区分 As Short
        Dim 保存対象 As Short
        Dim 選挙区印字 As Short
        Dim 付票サイズ As Short
        Dim 付票用紙 As Short
        Dim 通称戸籍按分区分 As Short
        Dim 開票結果編集可否 As Short
		''' <summary>
		''' Upper bound 9 gives ten elements, 0 through 9; without Preserve, calling it again clears
		''' any stored values.
		''' </summary>
		Public Sub Initialize()
            ReDim 票束(9)
        End Sub
	End Structure

	''' <summary>
	''' Mirrors the Win32 FILETIME layout: one 64-bit count of 100-nanosecond intervals, whose value
	''' is dwHighDateTime * 2^32 plus dwLowDateTime read as unsigned.
	''' </summary>
	Public Structure FILETIME
		Dim dwLowDateTime As Integer
		Dim dwHighDateTime As Integer
	End Structure

	''' <summary>
	''' The two equipment arrays get six slots each, 0 to 5, from Initialize; 読取機数 and 計算機数 are
	''' separate counts that nothing here keeps in step with the array sizes.
	''' </summary>
	Public Structure KaihyokuData
		Dim 使用フラグ As Short
		Dim 開票区名 As String
		Dim 開票所施設名 As String
		Dim 開票所住所 As String
		Dim 市区町村コード As String
		Dim 読取機数 As Short
		Dim 計算機数 As Short
        <VBFixedArray(5)> Dim 読取機情報() As YomitorikiData
        <VBFixedArray(5)> Dim 計算機情報() As YomitorikiData
		Public Sub Initialize()
            ReDim 読取機情報(5)
            ReDim 計算機情報(5)
        End Sub
	End Structure

	Public Structure OldKaihyokuData
		Dim 旧開票区名 As String
		Dim 開票区ID As Short
	End Structure

	Public Structure PrnCustomData
		Dim OriginalNm As String
		Dim CustomNm As String
	End Structure

	Public Structure SokuhoData
		Dim 選挙ID As Short
		Dim 番号 As Short
		Dim 届出番号 As Short
		Dim 順位 As Short
		Dim 党派ID As Short
		Dim 党派名 As String
		Dim 党派略称 As String
		Dim 対象名 As String
		Dim 対象名カナ As String
		Dim 得票数 As Decimal
		Dim 表示票数 As String
		Dim 外字代替 As String
		Dim 当落区分 As String
		Dim 電子得票数 As Decimal
		Dim 電子表示票数 As String
		Dim 不在得票数 As Decimal
		Dim 不在表示票数 As String
		Dim 按分詳細票数 As Decimal
		Dim 新現元前 As Short
		Dim 届出の別 As Short
		Dim 党派カナ As String
	End Structure

	Public Structure SystemEnvData
		' 1:開票データを全て作成（共通部分のみでもよい）し作成
		' 0:開票結果データは読み込み、HeadデータなどのExportは再作成
		Dim GetDataType As Short
		Dim Custom_ID As String ' カスタマイズID
		Dim MakeDate As String ' 作成年月日

		Dim LandefenDBPath As String ' テラック使用時のDBパス
		Dim LandefenDBPathSub As String ' テラック使用時のDBパス(サブ)
		Dim TohyoDBPath As String ' 投票所台帳DBのパス

		Dim ModeLite As Boolean ' モード
		Dim LiteBGColor As System.Drawing.Color ' 背景色

        Dim KaihyokuCount As Short '開票区数
        Dim OldKaihyokuCount As Short '旧開票区数
		Dim G_KaihyokuID As Short '開票区ＩＤ

        Dim ClientType As Short ' 端末タイプ (別記参照)
        Dim ClientNo As Short ' 端末番号
        Dim Kind14 As Boolean '14選挙対応の有効無効
		Dim ExportType As String ' 出力タイプ (1:全件ステータス 2:差分出力) 2:クライアント側で処理中
        Dim WebExportType As String ' webアップロード出力タイプ (1:全件ステータス 2:差分出力)
		'  @出力対象ファイル一覧
		'  Export_選挙コード(0-49, 0-2)   : 選挙コード, 選挙種類, 選挙名(あれば)
		'  Export_Kaihyoroku_コード(0-49, 0-2)  :  開票録コード、選挙ID、開票区ID
		'  Export_出力パス(0-40)   : 該当選挙のファイル名(選挙ID要素１００での選挙名)
		'  Export_出力パス2ｋ(0-40)   : 該当選挙のファイル出力パス
        Dim FuzokuhyoIsYuko As Boolean '付表有効無効

		<VBFixedArray(49)> Dim SenkyoCode() As Short
		<VBFixedArray(49, 2)> Dim KaihyorokuCode(,) As Short
		<VBFixedArray(49)> Dim ExportFilePrefix() As String
		<VBFixedArray(49)> Dim ExportPath() As String
        <VBFixedArray(49)> Dim WebExportFilePrefix() As String
        <VBFixedArray(49)> Dim WebExportPath() As String
		Dim Flag_Chukan As Short
		Dim Flag_Kakutei As Short
		Dim PrtAnbunList As Boolean
        Dim TenjiDetail As Boolean '投票区の際は(1:あり/2:なし)
        Dim FusokuDetail As Boolean '投票区の際は(1:あり/2:なし)
        Dim HoshiDisp As Boolean '★印（⇒記号）表示有無（1:あり 2:なし）
        Dim TachiaiDelete As Boolean '立会い選挙人属性削除有無（1:あり 2:なし）
        Dim SokuhoNotUse As Boolean '(１：する２：しない)
        Dim SokuhoType As Short '速報の種類(1:候補者 2:政党 3:女性 4:両方)
        Dim FuhyoType As Short '付表の種類(0:使わない　1:候補者 2:範囲)
        Dim LabelFuhyo As Short 'ラベル付票(1:あり、２：なし)
        Dim PrtMochikaeri As Boolean '持ち帰り伝票全体のコントロールフラグ
        Dim WareWare As Short '1:按分　2:割り勘
        Dim FujuriIsFusoku As Boolean '記号式時不受理を不足無効票に含める（あり）
        Dim KanshiInterval As Short '監視IF間隔（分）
        Dim ShukeiType As Short '開票事務集計での特殊処理区分（1：0票の者は表示しない 2:無効票のみの候補者を表示しない 3:両方）
        Dim ConTimeOut As Short
        Dim TokInpItiran As Boolean
        Dim ChkPrintBarCD As Boolean '速報参考資料で印字された支庁のチェックボックスに☆
        Dim FixTachiaiEdit As Boolean '立会い選挙人の編集をタブレットで出来ないようにする
        Dim BackForm As Boolean '投票中での戻るボタンの表示無効
        '出口調査の処理対象保存フォルダ(2010.04.02
        Dim PrtKnrFolder As String
        ''' <summary>
        ''' Gives each per-election array fifty slots, 0 to 49, and KaihyorokuCode a 50 by 3 grid;
        ''' without Preserve, calling it on a filled structure clears all six arrays.
        ''' </summary>
        Public Sub Initialize()
            ReDim SenkyoCode(49)
            ReDim KaihyorokuCode(49, 2)
            ReDim ExportFilePrefix(49)
            ReDim ExportPath(49)
            ReDim WebExportFilePrefix(49)
            ReDim WebExportPath(49)
        End Sub
	End Structure

	''' <summary>
	''' Matches WIN32_FIND_DATA field for field; the two ByValTStr strings are inline buffers of 260
	''' and 14 characters ending at the first null, and the file size is nFileSizeHigh * 2^32 +
	''' nFileSizeLow.
	''' </summary>
	Public Structure WIN32_FIND_DATA
		Dim dwFileAttributes As UInteger
		Dim ftCreationTime As System.Runtime.InteropServices.ComTypes.FILETIME
		Dim ftLastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
		Dim ftLastWriteTime As System.Runtime.InteropServices.ComTypes.FILETIME
		Dim nFileSizeHigh As UInteger
		Dim nFileSizeLow As UInteger
		Dim dwReserved0 As UInteger
		Dim dwReserved1 As UInteger
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=MAX_PATH)> Public cFileName As String
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=14)> Public cAlternateFileName As String
	End Structure

    ''' <summary>
    ''' CharSet.Ansi binds to FindFirstFileA. The handle returned equals IntPtr(-1),
    ''' INVALID_HANDLE_VALUE, when nothing matches; FindNextFile then returns False once entries run
    ''' out.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="FindFirstFile", CharSet:=CharSet.Ansi)>
    Public Function FindFirstFile(ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As IntPtr
    End Function
    <DllImport("kernel32.dll", EntryPoint:="FindNextFile", CharSet:=CharSet.Ansi)>
    Public Function FindNextFile(ByVal hFindFile As IntPtr, ByRef lpFindFileData As WIN32_FIND_DATA) As Boolean
    End Function

    ''' <summary>
    ''' Decimal places for each rate; with 2 places a value of 87.6543 is cut to two decimals, 87.65
    ''' or 87.66 depending on the rounding applied.
    ''' </summary>
    Public Const conKaihyoRateShosuLen As Short = 2 '開票率小数点以下
	Public Const conMukoRateShosuLen As Short = 2 '無効投票率小数点以下
	Public Const conTokuhyoRateShosuLen As Short = 3 '得票率小数点以下
	Public Const conTohyoRateShosuLen As Short = 3 '投票率小数点以下

	Public Const conHasu_KaihyoRate As Short = 1 '開票率端数処理区分
	Public Const conHasu_MukoRate As Short = 1 '無効投票率端数処理区分
	Public Const conHasu_TokuhyoRate As Short = 0 '得票率端数処理区分
	Public Const conHasu_TohyoRate As Short = 0 '投票率端数処理区分

	Public Const conAnbunSimei As Short = 0 '按分者氏名上限
	Public Const conAnbunUji As Short = 1 '按分者氏上限
	Public Const conAnbunNa As Short = 2 '按分者名上限
	Public Const conAnbunToha As Short = 3 '按分Toha上限
    Public Const conAnbunRyaku As Short = 4 '按分略称上限
    Public Const conAnbunEtc As Short = 5 ' 按分付記上限

    Public Structure frmExportparaDef
        Dim Kind As Short '「出口調査＋選挙人データ」の区別(0,9:速報　1～8,10～15:特定の項目のみ出力)
        Dim Hirei As Boolean '併記の有無(任意の選挙、届出でない候補者出力可能の有無)
        Dim SenkyoID As Short '選挙ＩＤ
        Dim SenkyoName As String
        Dim SokuhoNum As String 'No.001,002
        Dim Kakutei As Boolean '開票確定の有無
        Dim SortKind As Short '○候補者ソート (1:投票用紙記載順 2:届出順)
        Dim SokuhoHour As String '速報時刻（時）
        Dim SokuhoMin As String '速報時刻（分）
        Dim TohyoType As Short '投票区の際は(1:あり/2:なし)
        Dim KaiID As Short '前段での開票ＩＤ（出口調査速報の場合での開票区ＩＤ）
        Dim ExportType As String '新旧 T:テラック新 M:メインモード 旧 3C旧 SE旧
    End Structure

    '@ フォームからのオブジェクト等への書き込み用
    Public PrnCustom() As PrnCustomData
    '@ カスタムデータの登録数
    Public PrnCustomCnt As Short

    '各ウィンドウの順序を定義
    Public Const HWND_BOTTOM As Short = 1
    ''' <summary>
    ''' Special hWndInsertAfter values for SetWindowPos: -1 keeps a window above non-topmost
    ''' windows, -2 removes that, 0 and 1 move it to the top or bottom of the z-order.
    ''' </summary>
    Public Const HWND_NOTOPMOST As Short = -2
    Public Const HWND_TOP As Short = 0
    Public Const HWND_TOPMOST As Short = -1

    ''' <summary>
    ''' Flag bits combined with Or; SWP_NOMOVE Or SWP_NOSIZE is 2 + 1 = 3, which changes only the
    ''' z-order. FRAMECHANGED and DRAWFRAME share &amp;H20, NOOWNERZORDER and NOREPOSITION share
    ''' &amp;H200.
    ''' </summary>
    Public Const SWP_FRAMECHANGED As Short = &H20S
    Public Const SWP_DRAWFRAME As Short = &H20S
    Public Const SWP_HIDEWINDOW As Short = &H80S
    Public Const SWP_NOACTIVATE As Short = &H10S
    Public Const SWP_NOCOPYBITS As Short = &H100S
    Public Const SWP_NOMOVE As Short = &H2S
    Public Const SWP_NOOWNERZORDER As Short = &H200S
    Public Const SWP_NOREDRAW As Short = &H8S
    Public Const SWP_NOREPOSITION As Short = &H200S
    Public Const SWP_NOSIZE As Short = &H1S
    Public Const SWP_NOZORDER As Short = &H4S
    Public Const SWP_SHOWWINDOW As Short = &H40S

    ''' <summary>
    ''' Decimal form of &amp;HF030, as SC_RESTORE below is of &amp;HF120; both go in wParam of
    ''' WM_SYSCOMMAND.
    ''' </summary>
    Public Const SC_MAXIMIZE As Integer = 61488
    Public Const WM_SYSCOMMAND As Short = &H112S
    Public Const WM_ACTIVATE As Short = &H6S
    Public Const WA_ACTIVE As Short = &H1S
    Public Const WM_CHAR As Short = &H102S
    '復元
    Public Const SC_RESTORE As Integer = 61728
    Public Const WM_WINDOWPOSCHANGED As Short = 71
    Public Const WM_CLOSE As Short = 16

    '以下の関数の定義が必要
    Public Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    Public Declare Function EnableMenuItem Lib "user32" (ByVal hMenu As Integer, ByVal wIDEnableItem As Integer, ByVal wEnable As Integer) As Integer
    ''' <summary>
    ''' Two overloads of one ANSI entry point differing only in whether lParam is a ByRef Short or
    ''' Integer; VB picks by the argument's type and passes the variable's address, so the message
    ''' can write back into it.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Short) As Integer
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    ''' <summary>
    ''' CharSet.Auto binds to GetPrivateProfileStringW on NT-based Windows. lpReturnedString must be
    ''' pre-padded to nSize characters, and the return is the count copied without the terminating
    ''' null, so only that many characters are kept.
    ''' </summary>
    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Auto)>
    Public Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function
    <DllImport("KERNEL32.DLL", EntryPoint:="WritePrivateProfileString", CharSet:=CharSet.Auto)>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    End Function
    ''' <summary>
    ''' Returns the section as key=value entries separated by nulls and ended by two nulls, to be
    ''' split on Chr(0) up to the returned length.
    ''' </summary>
    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileSection", CharSet:=CharSet.Auto)>
    Public Function GetPrivateProfileSection(ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function
    ''' <summary>
    ''' Without a CharSet this uses the DllImport default Ansi, unlike the Auto reads above;
    ''' lpString uses the same null-separated format and replaces the section's contents.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="WritePrivateProfileSection")>
    Public Function WritePrivateProfileSection(ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Boolean
    End Function

    ''' <summary>
    ''' The returned path ends with a backslash; the buffer is a pre-sized String as with
    ''' GetSystemDirectory.
    ''' </summary>
    Public Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer

	Public Structure YomitorikiData
		Dim 使用フラグ As Short
		Dim パス As String
		Dim IP As String
		Dim DBタイプ As Short
	End Structure
End Module
