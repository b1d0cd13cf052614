' Holds the settings for a TCP client: the remote IPEndPoint to connect to, the parsing delimiters
' and custom sentence-search function required by IClientSettings, and a flag for connecting
' synchronously. Every property reads or writes its backing field as given, with no validation or
' defaults beyond False for the flag.
Option Strict On
Option Explicit On
Option Infer Off
Imports ixdeMex.Framework.Core
Imports System.Net
Imports ixdeMex.Framework.Core.Utilities.AutoGUI
Namespace Comms


    Public Class ClientTCPSettings
        Implements IClientSettings

        ''' <summary>
        ''' Nothing until a caller assigns it, and any endpoint, including Nothing, is stored
        ''' unchanged.
        ''' </summary>
        Private _RemoteEndPoint As System.Net.IPEndPoint
        Public Property RemoteEndPoint() As System.Net.IPEndPoint
            Get
                Return Me._RemoteEndPoint
            End Get
            Set(value As System.Net.IPEndPoint)
                Me._RemoteEndPoint = value
            End Set
        End Property

#Region "Sentence Parsing Variables"
        Private _CustomParsingDelimiters As ComDelimiters
        ''' <summary>
        ''' Implemented for IClientSettings, so code that only holds the interface can read and
        ''' replace these delimiters.
        ''' </summary>
        Public Property CustomParsingDelimiters() As ComDelimiters _
            Implements IClientSettings.CustomParsingDelimiters

            Get
                Return Me._CustomParsingDelimiters
            End Get
            Set(ByVal value As ComDelimiters)
                Me._CustomParsingDelimiters = value
            End Set
        End Property


        Private _CustomParsingFunction As Parsing.CustomSencenceSearch
        Public Property CustomParsingFunction() As Parsing.CustomSencenceSearch _
            Implements IClientSettings.CustomParsingFunction

            Get
                Return Me._CustomParsingFunction
            End Get
            Set(ByVal value As Parsing.CustomSencenceSearch)
                Me._CustomParsingFunction = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Defaults to False; this class only stores the value.
        ''' </summary>
        Private _ConnectSynchronously As Boolean = False
        Public Property ConnectSynchronously() As Boolean
            Get
                Return Me._ConnectSynchronously
            End Get
            Set(value As Boolean)
                Me._ConnectSynchronously = value
            End Set
        End Property

    End Class

End Namespace
