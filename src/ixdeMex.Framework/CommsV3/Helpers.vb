Imports System.Management
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation


Namespace CommsV3
Public Class Helpers

    Public Shared Function GetLocalIPAddress() As String
        Try
            'This query works for laptops over rated with multiple network adapters in Windows 7. 
            'The query used in the CodeProject Article results in grabbing the wrong IP address.
            Using oSearcher As New Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
            Using oCol As Management.ManagementObjectCollection = oSearcher.Get()
            For Each oReturn As Management.ManagementBaseObject In oCol
                Using oReturn
                ' The first IP-enabled adapter wins, and its first listed address is returned. Any
                ' WMI failure, or no enabled adapter, gives an empty string.
                If CBool(oReturn("IPEnabled")) Then
                    Return CType(oReturn("IPAddress"), String())(0)
                End If
                End Using
            Next
            End Using
            End Using
            Return ""
        Catch
            Return ""
        End Try
    End Function

    Public Shared Function TestPortAvailability(ByVal PortNumber As Integer) As Boolean
        ' Only active TCP listeners are checked; UDP bindings and established connections are not
        ' counted.
        Return Not IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Any(Function(x) x.Port = PortNumber)
    End Function

End Class
End Namespace
