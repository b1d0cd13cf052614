' Adapts MTCPServer to a single client. The constructor sets MaxConnections to 1. The overridden
' status and data callbacks are re-raised as public events, and both Send overloads write to the
' first entry of Connections. Status keeps the last status reported by any connection.
Option Strict On
Option Explicit On
Option Infer Off
Imports ixdeMex.Framework.Core

Namespace Comms

    Public Class SITCPServer
        Inherits MTCPServer


#Region "Properties"

        Private _Status As ConnectionStatus
        Public Property Status() As ConnectionStatus
            Get
                Return Me._Status
            End Get
            Private Set(ByVal value As ConnectionStatus)
                Me._Status = value
            End Set
        End Property

#End Region


#Region "Events"
        Public Event StatusChangeReported(ByVal ConnectionWithNewStatus As IMTCPConnection, ByVal NewStatus As ConnectionStatus)
        ''' <summary>
        ''' Status is updated before the event is raised, so handlers that read Status see the new
        ''' value.
        ''' </summary>
        Protected Overrides Sub ConnectionStatusChanged(ByVal ChangedConnection As IMTCPConnection, ByVal NewStatus As ConnectionStatus)
            Me.Status = NewStatus
            RaiseEvent StatusChangeReported(ChangedConnection, NewStatus)
        End Sub

        Public Event NewDataReceivedEvent(ByVal NewDat As Byte())
        ''' <summary>
        ''' Only the received bytes are passed on; the connection that delivered them is dropped
        ''' from the event.
        ''' </summary>
        Protected Overrides Sub NewDataReceived(ByVal ReceivedByConnection As IMTCPConnection, ByVal NewReceivedData As Byte())
            RaiseEvent NewDataReceivedEvent(NewReceivedData)
        End Sub
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
            Me.MaxConnections = 1
        End Sub

        Public Sub Send(ByVal StringToSend As String)
            ' With no connection the call does nothing and raises no error.
            If Me.Connections.Count >= 1 Then
                Me.Connections(0).Send(StringToSend)
            End If
        End Sub
        Public Sub Send(ByVal BytesToSend As Byte())
            If Me.Connections.Count >= 1 Then
                Me.Connections(0).Send(BytesToSend)
            End If
        End Sub
#End Region

    End Class

End Namespace
