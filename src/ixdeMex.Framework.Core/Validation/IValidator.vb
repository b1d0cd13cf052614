' Exposes its rules as a mutable list that callers can extend.
Imports System.Runtime.CompilerServices

Namespace Validation

    Public Interface IValidator

        ReadOnly Property Rules As IList(Of IValidationRule)

    End Interface

End Namespace
