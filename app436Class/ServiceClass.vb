''' <summary>
''' Published by SynchroClient over .NET Remoting (HTTP port 600, "synchro"). The voting system
''' calls RequestSend, which raises CallClient in SynchroClient's process.
''' </summary>
Public Class ServiceClass
    Inherits MarshalByRefObject

    Public Event CallClient()

    Public Sub RequestSend()
        RaiseEvent CallClient()
    End Sub

    ' No lease: the service lives as long as the program. (OpenService sets LeaseTime to Zero for
    ' this, but Mono expires such a lease at its first check, about 10 seconds on.)
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
