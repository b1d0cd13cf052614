' Only stores the list of rules; this class never calls Validate on them.
Imports System.Collections.Generic

Namespace Validation
Public Class Validator
    Implements IValidator

    Private _Rules As IList(Of IValidationRule) = New List(Of IValidationRule)

    Public ReadOnly Property Rules As IList(Of IValidationRule) Implements IValidator.Rules
        Get
            Return _Rules
        End Get
    End Property
End Class
End Namespace
