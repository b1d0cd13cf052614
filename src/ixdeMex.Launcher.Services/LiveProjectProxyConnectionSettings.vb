' Immutable bundle of the settings needed to connect one live project: the project host and login,
' the proxy mode with its host and credentials, and the project's GUID and numeric ID, all fixed
' at construction and exposed read-only.
Namespace ixdeMex.Launcher.Services
Public Class LiveProjectProxyConnectionSettings
    ''' <summary>
    ''' Arguments are stored exactly as given with no checks, so null or empty strings reach
    ''' whatever consumes these settings.
    ''' </summary>
    Public Sub New(host As String, username As String, passwordHash As String, proxyMode As ProxyMode, proxyHost As String, proxyUsername As String, proxyPassword As String, proxyProjectGUID As String, projectID As Long)
        _Host = host
        _Username = username
        _PasswordHash = passwordHash
        _ProxyMode = proxyMode
        _ProxyHost = proxyHost
        _ProxyUsername = proxyUsername
        _ProxyPassword = proxyPassword
        _ProxyProjectGUID = proxyProjectGUID
        _ProjectID = projectID
    End Sub

    Public ReadOnly Property Host As String
    Public ReadOnly Property Username As String
    Public ReadOnly Property PasswordHash As String
    Public ReadOnly Property ProxyMode As ProxyMode
    Public ReadOnly Property ProxyHost As String
    Public ReadOnly Property ProxyUsername As String
    Public ReadOnly Property ProxyPassword As String
    Public ReadOnly Property ProxyProjectGUID As String
    Public ReadOnly Property ProjectID As Long
End Class
End Namespace
