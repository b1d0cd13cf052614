Imports System.ComponentModel

Namespace Validation

    ''' <summary>
    ''' represents an object whose validation errors are kept by an error manager
    ''' </summary>
    Public Interface IValidatable
        Inherits INotifyDataErrorInfo

        ReadOnly Property ErrorManager As IErrorManager

    End Interface

    ''' <summary>
    ''' represents a validatable object that holds its own validation rules
    ''' </summary>
    Public Interface IValidate
        Inherits IValidatable

        ReadOnly Property Validator As IValidator

    End Interface

End Namespace
