Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Tests the client's start-up and how it reads the voting day. The first test copies the build
''' into a fresh folder and launches it. It waits for today's log to report the FTP test success,
''' then checks that a second launch exits within 30 seconds and does not log a second start. The
''' second test fills the election table and checks which date is taken.
''' </summary>
Public Class StartTests
    ' Started as start.sh starts it: through the copy of the Mono runtime named SynchroClient.
    <Fact> Public Sub Main_StartsToTheTrayWithTheSampleData_AndRefusesASecondStart()
        Prepare("start")
        Dim dir = Path.Combine(SiteDir, "app")
        Directory.CreateDirectory(dir)
        ' Only libraries, native objects, the program and the runtime copy are taken from the
        ' build output.
        For Each f In Directory.GetFiles(Bin).Where(Function(n) n.EndsWith(".dll") OrElse n.EndsWith(".so") OrElse n.EndsWith("SynchroClient.exe") OrElse n.EndsWith("SynchroClient"))
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        WriteConfig(dir, Settings())
        Dim start = New ProcessStartInfo(Path.Combine(dir, "SynchroClient"), "SynchroClient.exe") With {.WorkingDirectory = dir, .UseShellExecute = False}
        Dim p = Process.Start(start), second As Process = Nothing
        Try
            Dim log = Path.Combine(dir, "SyncroClientLog" & Date.Today.ToString("yyyyMMdd") & ".txt")
            Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("受信元へのFTP送信テストに成功しました")), "log: " & If(File.Exists(log), File.ReadAllText(log), "none"))
            Assert.Contains("起動しました", File.ReadAllText(log))
            second = Process.Start(start)
            Assert.True(second.WaitForExit(30000))
            ' Exactly one start message shows the second process quit without starting, while the
            ' first stays alive.
            Assert.Single(Regex.Matches(File.ReadAllText(log), "起動しました"))
            Assert.False(p.HasExited)
        Finally
            For Each q In {p, second}.Where(Function(x) x IsNot Nothing AndAlso Not x.HasExited)
                q.Kill()
                q.WaitForExit()
            Next
        End Try
    End Sub

    <Fact> Public Sub 執行日取得_TakesTheOnlyDayOrTheEarliestOfSeveral()
        Prepare("voting-day")
        ' Before any rows exist, strVotingDay holds today's date in yyyy/MM/dd form.
        Assert.Equal(Date.Today.ToString("yyyy/MM/dd"), strVotingDay)
        Query("INSERT INTO 選挙情報 VALUES (2, @p0), (3, @p1);", "2026-01-05 00:00:00", "2027-02-01 00:00:00")
        clsMDB = New clsOperateMDB
        clsMDB.OpenConnection(MdbPath)
        Assert.True(執行日取得())
        ' With 2026-01-05 and 2027-02-01 stored, the earlier date wins.
        Assert.Equal("2026/01/05", strVotingDay)
        Query("DELETE FROM 選挙情報;")
        Assert.False(執行日取得())
        ' An empty table returns False and leaves the previous value in place.
        Assert.Equal("2026/01/05", strVotingDay)
    End Sub
End Class
