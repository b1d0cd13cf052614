Namespace CommsV2
''' <summary>
''' Defines basic constructor settings for socks and other network proxy servers
''' </summary>
''' <remarks>
''' Since i have to do this soon for a drone controller system, seems prudent to develop a base class for it here as well.
''' note that this uses the <see cref="ProxyServerType"/> enumeration to specify if it is a socks 5 or something
''' </remarks>
Public Class ProxyServerSettings


    ''' <summary>
    ''' Specifies which Protocol and Type of Proxy Server this represents, allowing the 
    ''' <see cref="IDeviceConnectionFactory"/> to properly parse the remaining settings
    ''' and identify which default implementation(s) of proxy server support it has to 
    ''' pas this information onto.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ServerType As ProxyServerType = ProxyServerType.SOCKS5

    ''' <summary>
    ''' Specifies the physical or DNS mapped Host address for the server.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks><para>If <see cref="ServerType"/> is <see cref="ProxyServerType.SOCKS5"/>, then specifies the
    ''' address for the SOCKS5 proxy server </para></remarks>
    Public Property ProxyHost As String = ""
    ''' <summary>
    ''' Port Number to use to connect to the server
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProxyPort As Integer = 0
    ''' <summary>
    ''' User ID to use on the Proxy Server for verification 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>May be ignored by security system implemented through the Proxy Server</remarks>
    Public Property UserID As String = ""
    ''' <summary>
    ''' Password that accompanies the User ID, so that can be verified successfully.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>May be ignored by security system implemented through the Proxy Server</remarks>
    Public Property Password As String = ""
End Class
End Namespace
