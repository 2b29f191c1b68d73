Imports System.IO

Public Class StartTests
    <Fact> Public Sub Main_StartsToTheTrayWithTheSampleData()
        Prepare("start")
        Dim dir = Path.Combine(SiteDir, "app")
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(Bin).Where(Function(n) n.EndsWith(".dll") OrElse n.EndsWith(".so") OrElse n.EndsWith("SynchroClient.exe"))
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        WriteConfig(dir, Settings())
        Dim p = Process.Start(New ProcessStartInfo("mono", "SynchroClient.exe") With {.WorkingDirectory = dir, .UseShellExecute = False})
        Try
            Dim log = Path.Combine(dir, "SyncroClientLog" & Date.Today.ToString("yyyyMMdd") & ".txt")
            Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("受信元へのFTP送信テストに成功しました")), "log: " & If(File.Exists(log), File.ReadAllText(log), "none"))
            Assert.Contains("起動しました", File.ReadAllText(log))
            Assert.False(p.HasExited)
        Finally
            p.Kill()
            p.WaitForExit()
        End Try
    End Sub

    <Fact> Public Sub 執行日取得_TakesTheOnlyDayOrTheEarliestOfSeveral()
        Prepare("voting-day")
        Assert.Equal(Date.Today.ToString("yyyy/MM/dd"), strVotingDay)
        Query("INSERT INTO 選挙情報 VALUES (2, @p0), (3, @p1);", "2026-01-05 00:00:00", "2027-02-01 00:00:00")
        clsMDB = New clsOperateMDB
        clsMDB.OpenConnection(MdbPath)
        Assert.True(執行日取得())
        Assert.Equal("2026/01/05", strVotingDay)
    End Sub
End Class
