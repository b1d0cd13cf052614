' Adds INotifyDataErrorInfo support and rule-based validation to a page view model. Error queries
' and HasErrors go to an ErrorManager that is created on first use. That manager's callback raises
' ErrorsChanged for the affected property name. The Validator is also created lazily, through the
' overridable CreateValidator.
Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
    Public Class ValidatablePageViewModel
        Inherits PageViewModel
        Implements IValidate

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        Public Function GetErrors(propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
            Return ErrorManager.GetErrors(propertyName)
        End Function

        Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged

        Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
            Get
                Return ErrorManager.HasErrors
            End Get
        End Property

        Public ReadOnly Property ErrorManager As IErrorManager Implements IValidate.ErrorManager
            Get
                If _ErrorManager Is Nothing Then
                    ' The callback passes the property name straight into ErrorsChanged, so
                    ' bindings listening to this object are told which property's errors changed.
                    _ErrorManager = New ErrorManager(Sub(x) RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(x)))
                End If
                Return _ErrorManager
            End Get
        End Property
        Private _ErrorManager As IErrorManager


        Public ReadOnly Property Validator As IValidator Implements IValidate.Validator
            Get
                ' The validator is built on first access to Validator rather than in the
                ' constructor.
                If _Validator Is Nothing Then
                    _Validator = CreateValidator()
                End If
                Return _Validator
            End Get
        End Property
        Private _Validator As IValidator

        ''' <summary>
        ''' Runs the rules; any invalid result throws a ValidationException.
        ''' </summary>
        Protected Sub Validate()
            If Validator.Validate().Any(Function(x) Not x.IsValid) Then Throw New ValidationException(ValidationMessages.DefaultError)
        End Sub

        ''' <summary>
        ''' Override this to supply a different validator, which is used the first time Validator is
        ''' read.
        ''' </summary>
        Protected Overridable Function CreateValidator() As IValidator
            Return New Validator()
        End Function
    End Class
End Namespace
