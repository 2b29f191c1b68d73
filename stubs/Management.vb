' Stand-in for WMI (System.Management), which Mono does not implement. Compiled into SynchroClient
' on non-Windows builds only. It answers "SELECT * FROM Win32_NetworkAdapterConfiguration" from
' this machine's own network interfaces: Caption is "[0000000N] " and the description, as Windows
' forms it; IPEnabled is True for an interface that is up and has an IPv4 address; IPAddress holds
' its addresses.
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Namespace Global.System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly mQuery As String

        Public Sub New(ByVal queryString As String)
            mQuery = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            If mQuery.IndexOf("Win32_NetworkAdapterConfiguration", StringComparison.OrdinalIgnoreCase) < 0 Then
                Throw New NotSupportedException(mQuery)
            End If
            Dim result As New ManagementObjectCollection
            Dim index As Integer = 0
            For Each ni As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                index += 1
                Dim addresses As New List(Of String)
                Dim hasIPv4 As Boolean = False
                For Each ua As UnicastIPAddressInformation In ni.GetIPProperties().UnicastAddresses
                    addresses.Add(ua.Address.ToString())
                    If ua.Address.AddressFamily = AddressFamily.InterNetwork Then hasIPv4 = True
                Next
                Dim mo As New ManagementObject
                mo.Properties("Caption") = "[" & index.ToString("00000000") & "] " & ni.Description
                mo.Properties("IPEnabled") = ni.OperationalStatus = OperationalStatus.Up AndAlso hasIPv4
                mo.Properties("IPAddress") = addresses.ToArray()
                result.Items.Add(mo)
            Next
            Return result
        End Function
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of ManagementObject)

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property
    End Class

End Namespace
