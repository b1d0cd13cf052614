' Passes when the validated value equals a value computed from the source object; otherwise it
' fails with the Invalid resource message.
Namespace Validation

    Public Class EqualValidator
        Implements ITargetValidator

        Private ReadOnly _ValueGetter As Func(Of Object, Object)

        Public Sub New(ByVal valueGetter As Func(Of Object, Object))
            If valueGetter Is Nothing Then Throw New ArgumentNullException("valueGetter")

            _ValueGetter = valueGetter

        End Sub

        Protected ReadOnly Property Message As String
            Get
                Return My.Resources.Validation.Invalid
            End Get
        End Property

        Public Overridable Function Validate(target As ValidationTarget) As ValidationResult Implements ITargetValidator.Validate
            ' Object.Equals treats two Nothing values as equal, and boxed numbers must also match
            ' in type, so an Integer 1 and a Long 1 differ.
            If Object.Equals(_ValueGetter(target.Source), target.Value) Then
                Return ValidationResult.Success
            Else
                Return New ValidationResult(Message)
            End If
        End Function

    End Class

End Namespace
