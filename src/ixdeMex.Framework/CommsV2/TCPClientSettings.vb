Imports ixdeMex.Framework.Core

Namespace CommsV2

Public Class TCPClientSettings

#Region "Properties"

    Public Property RemoteHost As String
    Public Property RemotePort As Integer
    ''' <summary>
    ''' Defaults to False, so it stays False unless set directly or loaded from XML.
    ''' </summary>
    Public Property ConnectSynchronously As Boolean = False

    Public Property ProxyServer As ProxyServerSettings

#End Region

#Region "Public Functions"

    Public Function Serialize() As String
        ' Produces the XML that the string-taking constructor reads back, so the two round-trip
        ' the settings.
        Return Serialization.XMLSerialization.GetXMLString(Of TCPClientSettings)(Me)
    End Function

#End Region

#Region "New()"

    ''' <summary>
    ''' Leaves RemoteHost and ProxyServer as Nothing, RemotePort as 0 and ConnectSynchronously as
    ''' False.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(XMLSerializedObject As String)
        ' RemoteHost, RemotePort, ConnectSynchronously and ProxyServer are copied from the XML.
        Dim oClientSettins = Serialization.XMLSerialization.LoadFromXMLString(Of TCPClientSettings)(XMLSerializedObject)
        Me.RemoteHost = oClientSettins.RemoteHost
        Me.RemotePort = oClientSettins.RemotePort
        Me.ConnectSynchronously = oClientSettins.ConnectSynchronously
        Me.ProxyServer = oClientSettins.ProxyServer
    End Sub

#End Region

End Class

End Namespace
