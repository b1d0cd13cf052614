' Pairs an event's sender and arguments in a value type with structural equality, so they can
' travel together through reactive pipelines. A non-generic factory lets callers build one with
' type arguments inferred. Equality and hashing both use the default EqualityComparer for each
' type argument, so two notifications match when both their senders and their arguments match
' under those comparers.
Imports ixdeMex.Framework.Core
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports ixdeMex.Framework.Core.Utilities

Namespace Global.System.Reactive
Public NotInheritable Class EventNotification
    ''' <summary>
    ''' This shared factory lets TSender and TEventArgs be inferred from the arguments instead of
    ''' written out.
    ''' </summary>
    Public Shared Function Create(Of TSender, TEventArgs As EventArgs)(sender As TSender, eventArgs As TEventArgs) As EventNotification(Of TSender, TEventArgs)
        Return New EventNotification(Of TSender, TEventArgs)(sender, eventArgs)
    End Function
End Class

Public Structure EventNotification(Of TSender, TEventArgs As System.EventArgs)
    Implements IEquatable(Of EventNotification(Of TSender, TEventArgs))

    Public Sub New(sender As TSender, eventArgs As TEventArgs)
        Me.Sender = sender
        _EventArgs = eventArgs
    End Sub

    Public ReadOnly Property Sender As TSender

    Public ReadOnly Property EventArgs As TEventArgs

    Public Overloads Function Equals(other As EventNotification(Of TSender, TEventArgs)) As Boolean Implements IEquatable(Of EventNotification(Of TSender, TEventArgs)).Equals
        ' The default comparers handle Nothing for reference types and otherwise use each type's
        ' own Equals.
        Return EqualityComparer(Of TSender).Default.Equals(Sender, other.Sender) AndAlso
               EqualityComparer(Of TEventArgs).Default.Equals(EventArgs, other.EventArgs)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Nothing never equals a structure instance, and any other type fails the TypeOf test.
        If ReferenceEquals(Nothing, obj) Then Return False
        Return TypeOf obj Is EventNotification(Of TSender, TEventArgs) AndAlso Equals(DirectCast(obj, EventNotification(Of TSender, TEventArgs)))
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Multiplying by 397L widens the value to Long before the Xor, so the product cannot
        ' overflow. The Long result is then passed to ToUncheckedInteger to produce the Integer
        ' hash.
        Return (EqualityComparer(Of TSender).Default.GetHashCode(Sender) * 397L Xor EqualityComparer(Of TEventArgs).Default.GetHashCode(EventArgs)).ToUncheckedInteger()
    End Function

    Public Shared Operator =(left As EventNotification(Of TSender, TEventArgs), right As EventNotification(Of TSender, TEventArgs)) As Boolean
        ' The two-argument Equals here is Object.Equals, which boxes both values and reaches the
        ' typed Equals through the override above.
        Return Equals(left, right)
    End Operator

    Public Shared Operator <>(left As EventNotification(Of TSender, TEventArgs), right As EventNotification(Of TSender, TEventArgs)) As Boolean
        Return Not Equals(left, right)
    End Operator
End Structure

End Namespace
