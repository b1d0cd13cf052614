' Checks that the validated value lies between bounds computed from the source object, inclusive
' or exclusive, and compares all three values as Double.
Namespace Validation

    Public Class RangeValidator
        Implements ITargetValidator

        Private ReadOnly _StartValueGetter As Func(Of Object, Object)
        Private ReadOnly _EndValueGetter As Func(Of Object, Object)
        Private ReadOnly _Inclusive As Boolean
        Private ReadOnly _Message As String

        ''' <summary>
        ''' The getters are not null-checked here, so a Nothing getter only fails later, when
        ''' Validate calls it.
        ''' </summary>
        Public Sub New(startValueGetter As Func(Of Object, Object), endValueGetter As Func(Of Object, Object), message As String, inclusive As Boolean)
            _StartValueGetter = startValueGetter
            _EndValueGetter = endValueGetter
            _Message = message
            _Inclusive = inclusive

        End Sub

        Public Function Validate(ByVal target As ValidationTarget) As ValidationResult Implements ITargetValidator.Validate
            Dim startValue = _StartValueGetter(target.Source)
            Dim endValue = _EndValueGetter(target.Source)

            ' CDbl throws on a value that cannot be converted to a number, and Nothing converts to
            ' 0.
            Dim val = CDbl(target.Value)
            Dim start = CDbl(startValue)
            Dim final = CDbl(endValue)

            ' Example: with start 1 and end 10, a value of 10 passes when inclusive but fails when
            ' exclusive, and 0 fails in both cases.
            If _Inclusive AndAlso start <= val AndAlso final >= val Then
                Return ValidationResult.Success
            ElseIf Not _Inclusive AndAlso start < val AndAlso final > val Then
                Return ValidationResult.Success
            Else
                ' Without a custom message, the failure text is only the raw bounds, such as "1 -
                ' 10".
                Dim msg As String = If(String.IsNullOrEmpty(_Message), String.Format("{0} - {1}", startValue, endValue), _Message)
                Return New ValidationResult(msg)
            End If
        End Function

    End Class

End Namespace
