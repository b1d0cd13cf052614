' Runs a caller's predicate against the source object, not the validated value. When it returns
' false, it fails with the given message or with the Invalid resource.
Namespace Validation

    Public Class PredicateValidator
        Implements ITargetValidator

        Private ReadOnly _Predicate As Func(Of Object, Boolean)
        Private _Message As String

        Public Sub New(predicate As Func(Of Object, Boolean), Optional message As String = Nothing)
            If predicate Is Nothing Then Throw New ArgumentNullException("predicate")

            _Predicate = predicate
            ' An empty message is treated like Nothing and falls back to the resource text.
            _Message = If(String.IsNullOrEmpty(message), My.Resources.Validation.Invalid, message)

        End Sub

        ''' <summary>
        ''' Subclasses may override Message to build text for each failure, because Validate reads
        ''' it each time.
        ''' </summary>
        Protected Overridable ReadOnly Property Message As String
            Get
                Return _Message
            End Get
        End Property

        Public Function Validate(ByVal target As ValidationTarget) As ValidationResult Implements ITargetValidator.Validate
            If _Predicate(target.Source) Then
                Return ValidationResult.Success
            Else
                Return New ValidationResult(Message)
            End If
        End Function
    End Class

End Namespace
