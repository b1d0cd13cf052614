' A result hierarchy for validation rules. The base class holds a required error collection and
' reports the result as valid when that collection is empty. TargetValidationRuleResult ties
' errors to one ValidationTarget. AggregateValidationRuleResult exposes the per-item results of a
' rule, and ValidationException reports targets that cannot be validated.
Imports System.Collections.Generic

Namespace Validation
Partial Public Class AggregateValidationRuleResult
    Inherits ValidationRuleResult

    Private _InnerResults As IEnumerable(Of ValidationRuleResult)
    Public ReadOnly Property InnerResults As IEnumerable(Of ValidationRuleResult)
        Get
            Return _InnerResults
        End Get
    End Property

End Class

Public Class TargetValidationRuleResult
    Inherits ValidationRuleResult

    Private _Target As ValidationTarget
    Public Sub New(target As ValidationTarget, errors As IEnumerable(Of ValidationResult))
        MyBase.New(errors)
        ' The base constructor runs first, so a Nothing error list throws before the target is
        ' checked.
        If target Is Nothing Then Throw New ArgumentNullException(NameOf(target))
        _Target = target
    End Sub
    Public ReadOnly Property Target As ValidationTarget
        Get
            Return _Target
        End Get
    End Property
End Class

Public Class ValidationException
    Inherits Exception

    Sub New(message As String)
        MyBase.New(message)
    End Sub

    Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

Public MustInherit Class ValidationRuleResult

    Private _Errors As IEnumerable(Of ValidationResult)

    Public ReadOnly Property IsValid As Boolean
        Get
            ' Count enumerates the collection on each call; an empty collection, not a Nothing
            ' one, means valid.
            Return Errors.Count = 0
        End Get
    End Property

    Public ReadOnly Property Errors As IEnumerable(Of ValidationResult)
        Get
            Return _Errors
        End Get
    End Property

    Protected Sub New(errors As IEnumerable(Of ValidationResult))
        If errors Is Nothing Then Throw New ArgumentNullException(NameOf(errors))
        _Errors = errors
    End Sub

End Class
End Namespace
