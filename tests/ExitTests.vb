Imports System.Threading
Imports Xunit.Abstractions

<Assembly: TestCollectionOrderer("SynchroClient.Tests.ExitLast", "SynchroClient.Tests")>

''' <summary>Runs ExitTests last: 終了 can end the shared UI thread's message loop too.</summary>
Public Class ExitLast
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(collections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return collections.OrderBy(Function(c) c.DisplayName.EndsWith(".ExitTests"))
    End Function
End Class

Public Class ExitTests
    ' Main's thread: Form1 shown as a dialog, as Main shows it.
    <Fact> Public Sub Exit_EndsTheProgram()
        Prepare("exit")
        Ui(Sub() Form1().Dispose())  ' the program has one Form1: the shared UI thread's goes first
        strAdrSend = ""
        Dim f As SynchroClient.Form1 = Nothing
        Dim main As New Thread(Sub()
                                   f = SynchroClient.My.MyProject.Forms.Form1
                                   f.ShowDialog()
                               End Sub)
        main.SetApartmentState(ApartmentState.STA)
        main.Start()
        Assert.True(WaitFor(Function() f IsNot Nothing AndAlso f.IsHandleCreated AndAlso f.Visible))
        f.Invoke(Sub() f.終了ToolStripMenuItem.PerformClick())
        Assert.True(main.Join(10000))
        Assert.False(f.NotifyIcon1.Visible)
    End Sub
End Class
