Namespace Validation

Partial Public Class AggregateValidationRuleResult

    ''' <summary>
    ''' The errors of the aggregate are those of all inner results, so it is valid only when every
    ''' inner result is.
    ''' </summary>
    Public Sub New(innerResults As IEnumerable(Of ValidationRuleResult))
        MyBase.New(If(innerResults, Enumerable.Empty(Of ValidationRuleResult)()).SelectMany(Function(x) x.Errors).ToList())
        _InnerResults = innerResults
    End Sub

End Class

End Namespace
