Imports System

Namespace Core.Events
    ''' <summary>
    ''' Identifies one subscription by a random Guid and, on Dispose, calls the unsubscribe callback
    ''' its creator supplied.
    ''' </summary>
    Public Class SubscriptionToken
        Implements IEquatable(Of SubscriptionToken)
        Implements IDisposable

        ' Fields
        Private ReadOnly _token As Guid
        ''' <summary>
        ''' Cleared after the first Dispose, so the callback runs at most once.
        ''' </summary>
        Private _unsubscribeAction As Action(Of SubscriptionToken)

        ' Methods
        Public Sub New(ByVal unsubscribeAction As Action(Of SubscriptionToken))
            Me._unsubscribeAction = unsubscribeAction
            Me._token = Guid.NewGuid()
        End Sub

        ''' <summary>
        ''' Two tokens are equal only when their Guids match, and no token equals Nothing.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As SubscriptionToken) As Boolean Implements IEquatable(Of SubscriptionToken).Equals
            If other Is Nothing Then
                Return False
            End If
            Return Object.Equals(Me._token, other._token)
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Object.ReferenceEquals(Me, obj) Then
                Return True
            End If
            ' An object that is not a token becomes Nothing through TryCast, so it compares
            ' unequal.
            Return Me.Equals(TryCast(obj, SubscriptionToken))
        End Function

        ''' <summary>
        ''' Hashes the same Guid that Equals compares, so equal tokens always share a hash and can
        ''' serve as dictionary keys.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me._token.GetHashCode()
        End Function

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            ' Passes this token to the callback so the owner can find the matching subscription;
            ' later calls do nothing, and a token built with Nothing never unsubscribes.
            If Me._unsubscribeAction IsNot Nothing Then
                Me._unsubscribeAction(Me)
                Me._unsubscribeAction = Nothing
            End If
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
