Imports System.Reflection

Namespace Core.Events
    ''' <summary>
    ''' Holds a delegate either strongly (keepReferenceAlive) or through a weak reference to its
    ''' target, so that a subscription alone does not keep the subscriber alive.
    ''' </summary>
    Public Class DelegateReference
        Implements IDelegateReference

        Private ReadOnly _delegate As [Delegate]
        Private ReadOnly _weakReference As WeakReference
        Private ReadOnly _method As MethodInfo
        Private ReadOnly _delegateType As Type

        Public Sub New(ByVal [delegate] As [Delegate], ByVal keepReferenceAlive As Boolean)
            If [delegate] Is Nothing Then Throw New ArgumentNullException("delegate")

            If keepReferenceAlive Then
                _delegate = [delegate]
            Else
                _weakReference = New WeakReference([delegate].Target)
                _method = [delegate].Method
                _delegateType = [delegate].GetType()
            End If
        End Sub

        ''' <summary>
        ''' The delegate, or Nothing once the target of a weakly held delegate was collected.
        ''' </summary>
        Public ReadOnly Property Target As [Delegate] Implements IDelegateReference.Target
            Get
                If _delegate IsNot Nothing Then Return _delegate

                If _method.IsStatic Then Return [Delegate].CreateDelegate(_delegateType, Nothing, _method)

                Dim targetObject As Object = _weakReference.Target
                If targetObject Is Nothing Then Return Nothing
                Return [Delegate].CreateDelegate(_delegateType, targetObject, _method)
            End Get
        End Property
    End Class
End Namespace
