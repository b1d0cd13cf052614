' Implements INotifyDataErrorInfo by delegating to an error manager created on first use. The
' manager gets a callback that raises ErrorsChanged, and GetErrors and HasErrors simply query it.
Imports System.Collections
Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
''' <summary>
'''    ValidationBase supplies the capability to validate a property value with
'''    an expression.
''' </summary>
Public Class ValidatableViewModel
   Inherits ViewModel
   Implements IValidatable

#Region "Fields"

   Private _ErrorManager As IErrorManager

#End Region

#Region "Events"

   Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

#End Region

#Region "Properties"

   Public ReadOnly Property ErrorManager As IErrorManager Implements IValidatable.ErrorManager
      Get
         If _ErrorManager Is Nothing Then
            ' The callback's argument becomes the property name in DataErrorsChangedEventArgs, so
            ' the manager decides which property each notification names.
            _ErrorManager = New ErrorManager(Sub(x) RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(x)))
         End If
         Return _ErrorManager
      End Get
   End Property

#End Region

#Region "methods"

   Public Function GetErrors(propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
      Return ErrorManager.GetErrors(propertyName)
   End Function

   Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
      Get
         ' This is computed on every read and is not announced through PropertyChanged here, so
         ' bindings see a change only when they read it again.
         Return ErrorManager.HasErrors
      End Get
   End Property

#End Region

End Class
End Namespace
