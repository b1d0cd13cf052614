' Server holds the connection, proxy and credential settings for one remote server, and
' ServerMapping stores it in the Server table through an NHibernate by-code mapping. Host and
' ProxyHost may carry a port after their last colon. GetHost and GetProxyHost strip that suffix,
' while GetPort and GetProxyPort use it first and fall back to the separate Port or ProxyPort
' property. The properties are Overridable so NHibernate can substitute lazy-loading proxies.
Imports ixdeMex.Framework.Core.MVVM

Namespace ixdeMex.Launcher.Services
Public Class Server
  Implements INameID

#Region " Properties "

  Public Overridable Property ID As Long Implements INameID.ID
  Public Overridable Property Name As String Implements INameID.Name
  Public Overridable Property Host As String
  Public Overridable Property Port As Integer
  Public Overridable Property DefaultUsername As String
  Public Overridable Property DefaultPasswordHash As String
  Public Overridable Property ProjectID As Long
  Public Overridable Property Authentication As GeoServer.GeoExplorerServerSelector.Types.CredentialsAuthenticationMode

  'Proxy settings
  Public Overridable Property ProxyMode As ProxyMode
  Public Overridable Property ProxyHost As String
  ''' <summary>
  ''' GetProxyPort uses this only when ProxyHost carries no parseable port.
  ''' </summary>
  Public Overridable Property ProxyPort As Integer = 1080
  Public Overridable Property ProxyUsername As String
  Public Overridable Property ProxyPassword As String
  Public Overridable Property ProxyProjectGUID As String

  Public Overridable Property Application As ApplicationSource
  Public Overridable Property Source As CreatedSource
  Public Overridable Property SaveCredentials As Boolean = True
  Public Overridable Property [Default] As Boolean
  Public Overridable Property [Order] As Integer
  Public Overridable Property Created As DateTime
  Public Overridable Property Updated As DateTime

#Region " Obsolete "

<Obsolete()>
Public Overridable Property UseProxy As Boolean

#End Region

#End Region

#Region " Methods "

  Public Overridable Function GetHost() As String
    Return ParseHost(Host)
  End Function

  Public Overridable Function GetPort() As Integer
    ' For example "srv:8080" gives 8080 whatever Port holds, while "srv" or "srv:" gives Port.
    Return ParsePort(Host, Port)
  End Function

  Public Overridable Function GetProxyHost() As String
    Return ParseHost(ProxyHost)
  End Function

  Public Overridable Function GetProxyPort() As Integer
    Return ParsePort(ProxyHost, ProxyPort)
  End Function

  Private Function ParseHost(ByVal hostString As String) As String
    Try
      ' Splits at the last colon, so "a:b:9000" yields "a:b". A null, empty or colon-free string
      ' is returned unchanged.
      If (Not String.IsNullOrEmpty(hostString)) AndAlso hostString.Contains(":") Then
        Dim colonIdx As Integer = hostString.LastIndexOf(":")
        Return hostString.Substring(0, colonIdx)
      End If
    Catch x As Exception
    End Try

    'Return hostString, Just to be certain
    Return hostString
  End Function

  Private Function ParsePort(ByVal hostString As String, ByVal defaultPort As Integer) As Integer
    Try
      ' The EndsWith check keeps "srv:" from producing an empty number string.
      If (Not String.IsNullOrEmpty(hostString)) AndAlso hostString.Contains(":") AndAlso (Not hostString.EndsWith(":")) Then
        Dim colonIdx As Integer = hostString.LastIndexOf(":")
        ' Substring starts at the colon, so ":8080" is trimmed to "8080" before CInt. A
        ' non-numeric suffix such as "srv:abc" makes CInt throw, and the Catch turns that into
        ' defaultPort.
        Return CInt(hostString.Substring(colonIdx, hostString.Length - colonIdx).Trim(":"c))
      End If
    Catch x As Exception
    End Try

    'Return defaultPort if we could not parse HostString port
    Return defaultPort
  End Function

#End Region

End Class

Public Class ServerMapping
  Inherits NHibernate.Mapping.ByCode.Conformist.ClassMapping(Of Server)

  ''' <summary>
  ''' Each persisted column is listed explicitly, so a property added to Server is not stored until
  ''' it is mapped here.
  ''' </summary>
  Public Sub New()
    Table("Server")
    ' With the Identity generator, the database assigns ID on insert.
    Id(Function(x) x.ID, Sub(x) x.Generator(NHibernate.Mapping.ByCode.Generators.Identity))
    [Property](Function(x) x.Name)
    [Property](Function(x) x.Host)
    [Property](Function(x) x.Port)
    [Property](Function(x) x.DefaultUsername)
    [Property](Function(x) x.DefaultPasswordHash)
    [Property](Function(x) x.ProjectID)
    ' Not null with default 0 (Credentials), so rows written before this column existed read a mode.
    [Property](Function(x) x.Authentication, Sub(m) m.Column(Sub(c)
                                                               c.NotNullable(True)
                                                               c.Default(0)
                                                             End Sub))
    [Property](Function(x) x.ProxyMode)
    [Property](Function(x) x.ProxyHost)
    [Property](Function(x) x.ProxyPort)
    [Property](Function(x) x.ProxyUsername)
    [Property](Function(x) x.ProxyPassword)
    [Property](Function(x) x.ProxyProjectGUID)
    [Property](Function(x) x.Application)
    [Property](Function(x) x.Source)
    [Property](Function(x) x.SaveCredentials)
    [Property](Function(x) x.Default)
    [Property](Function(x) x.Order)
    [Property](Function(x) x.Created)
    [Property](Function(x) x.Updated)
    ' UseProxy stays mapped even though it is obsolete, so its existing column is still read and
    ' written.
    [Property](Function(x) x.UseProxy)
  End Sub

End Class

End Namespace
