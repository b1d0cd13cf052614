' Holds the validators of one rule in a list that starts empty.
Namespace Validation

    Public Class ValidatorGroup(Of TSource As IValidatable, TTarget)
        Implements ITargetValidatorGroup(Of TSource, TTarget)

        Private ReadOnly _Validators As List(Of ITargetValidator)

        Public Sub New()
            _Validators = New List(Of ITargetValidator)
        End Sub

        ''' <summary>
        ''' Returns the backing list itself, so additions such as Required's change this group
        ''' directly.
        ''' </summary>
        Public ReadOnly Property Validators As IList(Of ITargetValidator) Implements ITargetValidatorGroup(Of TSource, TTarget).Validators
            Get
                Return _Validators
            End Get
        End Property

    End Class

End Namespace
