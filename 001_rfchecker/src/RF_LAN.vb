Imports System.Net.NetworkInformation

Public Class RF_LAN

    ''' <summary>
    ''' MAC address della prima interfaccia attiva che non sia di loopback; vuoto se non ce ne sono.
    ''' </summary>
    Public Function IndirizzoMAC() As String
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If nic.OperationalStatus = OperationalStatus.Up AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                Return nic.GetPhysicalAddress().ToString
            End If
        Next
        Return String.Empty
    End Function

End Class
