Imports System.Net.NetworkInformation

Public Class CommsHelpers
	''' <summary>
	''' Returns a true or false depending on whether or not the passed port is currently in use
	''' </summary>
	Public Shared Function PortInUse(ByVal portToCheck As Integer) As Boolean
		Dim globalProperties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
		Dim tcpConnInfoArray() As System.Net.IPEndPoint = globalProperties.GetActiveTcpListeners()
		Return tcpConnInfoArray.Any(Function(x) x.Port = portToCheck)
	End Function

End Class
