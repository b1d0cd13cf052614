Imports System.Net.NetworkInformation

Namespace CommsV2
Public Class CommsV2Helpers

    ''' <summary>
    ''' Checks if a port in the system is active or not
    ''' </summary>
    ''' <param name="portToCheck">The port to check (Ex: 101)</param>
    ''' <returns>True if the port is in use and active, false otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function PortInUse(ByVal portToCheck As Integer) As Boolean
        Dim active_ports = From conn As Net.IPEndPoint In IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners() Where conn.Port = portToCheck
        Return active_ports.Any()
    End Function

End Class
End Namespace
