Imports System.IO

''' <summary>
''' Form1's private data methods are called directly on the UI thread with CallPrivate, against the
''' MDB that Prepare builds. Form1 does not need to be loaded.
''' </summary>
Public Class MdbTests
    <Fact> Public Sub 送信データ取得_WritesTheUnsentChangedAndCancelledTodayRowsAsCsv()
        Prepare("select")
        Dim f = Form1()
        Assert.Equal(4, CallPrivate(f, "送信データ取得"))
        ' Name pattern: TouhyokuCode, the voting day without slashes, the send time as
        ' yyyyMMddHHmmss, then "0.csv".
        Assert.Equal(TouhyokuCode & strVotingDay.Replace("/", "") & dtTxDateTime.ToString("yyyyMMddHHmmss") & "0.csv", CsvFileName)
        Dim rows = File.ReadAllLines(Path.Combine(WorkDir, CsvFileName)).Select(Function(l) l.Split(","c)).ToArray()
        Assert.Equal({"1001", "1002", "1003", "1006"}, rows.Select(Function(r) r(0)))
        ' Every row has 58 fields. Field 53 carries dtTxDateTime in its default ToString form, and
        ' field 14 is the place.
        Assert.All(rows, Sub(r) Assert.Equal(58, r.Length))
        Assert.All(rows, Sub(r) Assert.Equal(dtTxDateTime.ToString(), r(53)))
        Assert.Equal("第一投票所", rows(0)(14))
    End Sub

    <Fact> Public Sub 送信日時書込_StampsExactlyTheSelectedRows()
        Prepare("stamp")
        Dim f = Form1()
        CallPrivate(f, "送信データ取得")
        Assert.True(CallPrivate(f, "送信日時書込"))
        ' Send times are stored as 'yyyy-MM-dd HH:mm:ss' text, so the parameter is formatted the
        ' same way. SQLite returns the numbers as Long.
        Dim stamped = Query("SELECT 個人番号 FROM 投票情報 WHERE 送信日時 = @p0 ORDER BY 個人番号;", dtTxDateTime.ToString("yyyy-MM-dd HH:mm:ss"))
        Assert.Equal({1001L, 1002L, 1003L, 1006L}, stamped.Rows.Cast(Of DataRow).Select(Function(r) CLng(r(0))))
    End Sub

    ''' <summary>
    ''' 1001 is updated with state 7. 1004 is updated and 1007 inserted, both with apostrophes in
    ''' the text. 1002 is skipped and logged as a mismatch. 1003, whose sent time is 90 minutes old,
    ''' must keep its empty place.
    ''' </summary>
    <Fact> Public Sub 当日投票ＭＤＢ更新_UpdatesInsertsAndSkipsByTheStateAndTimeRules()
        Prepare("apply")
        Dim f = Form1()
        DwnFullFileName = Path.Combine(WorkDir, "0019999.zip")
        Dim csv = Path.Combine(WorkDir, "0019999.csv")
        File.WriteAllLines(csv, {
            CsvRow(1001, "7", "未送信へ", Date.Now),
            CsvRow(1004, "1", "O'Hara 更新", Date.Now),
            CsvRow(1007, "1", "D'Arcy 追加", Date.Now),
            CsvRow(1002, "1", "不整合", Date.Now),
            CsvRow(1003, "7", "後で変更", Date.Now.AddMinutes(-90))})
        Assert.True(CallPrivate(f, "当日投票ＭＤＢ更新"))
        Dim place = Function(no As Integer) Query("SELECT 投票場所 FROM 投票情報 WHERE 個人番号 = @p0;", no).Rows(0)(0).ToString()
        Assert.Equal("未送信へ", place(1001))
        Assert.Equal("O'Hara 更新", place(1004))
        Assert.Equal("D'Arcy 追加", place(1007))
        Assert.Equal("第一投票所", place(1002))
        Assert.Equal("", place(1003))
        Assert.Contains("当日投票ＭＤＢ・不整合1002", LogText())
        ' a short line fails the update, and the CSV is not left open
        File.WriteAllLines(csv, {"1004,1"})
        Assert.False(CallPrivate(f, "当日投票ＭＤＢ更新"))
        ' FileShare.None opens only if the failed update closed its reader, so this line throws
        ' otherwise.
        File.Open(csv, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
    End Sub
End Class
