''' <summary>
''' Proxy a TCP client connects through; with SOCKS5 the user ID and password are sent when the
''' proxy asks for them.
''' </summary>
Public Class ProxyServerSettings
	Public Property ServerType As ProxyServerType = ProxyServerType.SOCKS5
	Public Property ProxyHost As String = ""
	Public Property ProxyPort As Integer = 0
	Public Property UserID As String = ""
	Public Property Password As String = ""
End Class
