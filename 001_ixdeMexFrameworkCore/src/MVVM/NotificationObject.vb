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

End Class
End Namespace
