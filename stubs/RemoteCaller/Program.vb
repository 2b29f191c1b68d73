' Stand-in for the voting system's side of .NET Remoting: asks a running SynchroClient for an
' immediate send. Usage: mono RemoteCaller.exe [host]   (host defaults to 127.0.0.1)
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http

Module Program
    Function Main(ByVal args As String()) As Integer
        Dim host As String = If(args.Length > 0, args(0), "127.0.0.1")
        ChannelServices.RegisterChannel(New HttpClientChannel(), False)
        Dim service = CType(Activator.GetObject(GetType(app436Class.ServiceClass), "http://" & host & ":600/synchro"), app436Class.ServiceClass)
        service.RequestSend()
        Console.WriteLine("send requested at " & host)
        Return 0
    End Function
End Module
