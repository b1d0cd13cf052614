Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace MVVM
Public MustInherit Class NotificationObject
   Implements IBindableObject

#Region "Events"

   Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

   ''' <summary>
   ''' Private explicit implementation, so PropertyChanged can be raised only through the
   ''' IBindableObject interface.
   ''' </summary>
   Private Sub IBindableObject_RaisePropertyChanged(args As PropertyChangedEventArgs) Implements IBindableObject.RaisePropertyChanged
      RaiseEvent PropertyChanged(Me, args)
   End Sub

   ''' <summary>
   ''' Sets the backing field of a property and raises PropertyChanged when the value changed
   ''' (IBindableObjectExtensions.SetValue, callable from derived classes in any language).
   ''' </summary>
   Protected Function SetValue(Of T)(ByRef field As T, value As T, Optional updatedDelegate As Action(Of T, T) = Nothing, <CallerMemberName()> Optional ByVal propertyName As String = Nothing, Optional disposeOldValue As Boolean = False) As Boolean
      Return IBindableObjectExtensions.SetValue(Me, field, value, updatedDelegate, propertyName, disposeOldValue)
   End Function

End Class
End Namespace
