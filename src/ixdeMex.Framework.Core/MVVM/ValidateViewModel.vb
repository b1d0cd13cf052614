' A disposable view model that supports validation. The validator is built lazily through the
' overridable CreateValidator. Errors are held by an error manager created on first access. Each
' change the manager reports is first copied into the stored HasErrors property, which raises
' PropertyChanged when the value flips. After that, ErrorsChanged is raised for the named
' property.
Imports System.Collections
Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
''' <summary>
'''    ValidationBase supplies the capability to validate a property value with
'''    an expression.
''' </summary>
Public Class ValidateViewModel
   Inherits DisposableViewModel
   Implements IValidate, IValidatable

#Region "Fields"

   Private _ErrorManager As IErrorManager
   Private _HasErrors As Boolean
   Private _Validator As IValidator

#End Region

#Region "Events"

   Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

#End Region

#Region "Properties"

   Public ReadOnly Property ErrorManager As IErrorManager Implements IValidatable.ErrorManager
      Get
         If _ErrorManager Is Nothing Then
            _ErrorManager = New ErrorManager(Sub(x)
                                                ' HasErrors is updated before ErrorsChanged is
                                                ' raised, so handlers of that event already read the
                                                ' new state.
                                                HasErrors = _ErrorManager.HasErrors
                                                RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(x))
                                             End Sub)
         End If
         Return _ErrorManager
      End Get
   End Property

   Public Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
      Get
         Return _HasErrors
      End Get
      Private Set(value As Boolean)
         ' The setter is private, so only the error manager's callback changes the value. SetValue
         ' raises PropertyChanged only when the value actually differs.
         SetValue(_HasErrors, value)
      End Set
   End Property

   Public ReadOnly Property Validator As IValidator Implements IValidate.Validator
      Get
         If _Validator Is Nothing Then _Validator = CreateValidator()
         Return _Validator
      End Get
   End Property

#End Region

#Region "methods"

   Public Function GetErrors(propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
      Return ErrorManager.GetErrors(propertyName)
   End Function

   ''' <summary>
   ''' Override this to supply a different IValidator; it is called on the first read of Validator,
   ''' and the result is cached.
   ''' </summary>
   Protected Overridable Function CreateValidator() As IValidator
      Return New Validator
   End Function

#End Region

End Class
End Namespace
