' A base view model holds one model object. Replacing the model goes through SetValue, which
' raises PropertyChanged and receives OnModelUpdated as its callback with the old and new values.
Namespace MVVM
''' <summary>
'''    ModelWrapperViewModel
''' </summary>
Public MustInherit Class ModelWrapperViewModel(Of T)
   Inherits ViewModel
   Implements IModel(Of T)

#Region "Fields"

   Private _Model As T

#End Region

#Region "Properties"

   Public Property Model As T Implements IModel(Of T).Model
      Get
         Return _Model
      End Get
      Set(value As T)
         SetValue(_Model, value, AddressOf OnModelUpdated)
      End Set
   End Property

#End Region

#Region "methods"

   ''' <summary>
   ''' This hook is empty by default; override it to react when the model is replaced.
   ''' </summary>
   Protected Overridable Sub OnModelUpdated(ByVal oldValue As T, ByVal newValue As T)
   End Sub

#End Region

End Class
End Namespace
