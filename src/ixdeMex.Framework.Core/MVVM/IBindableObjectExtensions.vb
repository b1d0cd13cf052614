' Helpers for objects that raise property-change notifications. SetValue lets a backing-field
' setter assign, notify and optionally dispose in one call. The name-based overloads pass a name,
' from the caller or from a property expression, on to RaisePropertyChanged.
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices

Namespace MVVM

Public Module IBindableObjectExtensions
    ''' <summary>
    ''' Holds a suppression counter; CanRemove becomes true once the count drops to zero or below.
    ''' </summary>
    Private Class IBindableObjectState
        Public Property SuppressPropertyChangedCount As Integer
        Public ReadOnly Property CanRemove As Boolean
            Get
                Return Me.SuppressPropertyChangedCount <= 0
            End Get
        End Property
    End Class

    <Extension()>
    Public Sub RaisePropertyChanged(ByVal target As IBindableObject, <CallerMemberName> Optional ByVal propertyName As String = Nothing)
        target.RaisePropertyChanged(New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
    <Extension()>
    Public Sub RaisePropertyChanged(Of T)(ByVal target As IBindableObject, ByVal propertyExpression As Expression(Of Func(Of T)))
        Dim name = Utilities.PropertyHelper.ExtractPropertyName(propertyExpression, False)
        target.RaisePropertyChanged(name)
    End Sub

    <Extension()>
    Public Function SetValue(Of T)(target As IBindableObject, ByRef field As T, value As T, Optional updatedDelegate As Action(Of T, T) = Nothing, <CallerMemberName()> Optional ByVal propertyName As String = Nothing, Optional disposeOldValue As Boolean = False) As Boolean
        ' Object.Equals counts two Nothing values as equal, so assigning an equal value raises no
        ' event and returns False.
        If Object.Equals(field, value) Then Return False

        Dim currentValue = field
        field = value

        ' The field already holds the new value here, so handlers that read the property see it.
        ' The delegate then gets the old value and the new one.
        target.RaisePropertyChanged(propertyName)

        If updatedDelegate IsNot Nothing Then updatedDelegate.Invoke(currentValue, value)
        ' The old value is disposed only after the event and the delegate have run.
        If disposeOldValue AndAlso TypeOf currentValue Is IDisposable Then DirectCast(currentValue, IDisposable)?.Dispose()

        Return True
    End Function

End Module
End Namespace
