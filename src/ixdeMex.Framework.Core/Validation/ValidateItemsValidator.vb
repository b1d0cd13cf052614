' Passes when the value is a collection of IValidate items whose rules all validate; any other
' value, including Nothing, throws ArgumentException.
Namespace Validation

    Public Class ValidateItemsValidator
        Inherits RuleValidatorBase

        Protected Overrides Function IsValid(value As Object) As Boolean
            Dim validators = TryCast(value, IEnumerable(Of IValidate))
            If validators Is Nothing Then Throw New ArgumentException

            Return validators.Validate.All(Function(x) x.IsValid)
        End Function

    End Class

End Namespace
