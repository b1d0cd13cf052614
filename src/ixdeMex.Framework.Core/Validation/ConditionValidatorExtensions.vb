' Fluent When and Unless calls make validators in a group depend on a condition on the source by
' wrapping them in ConditionValidator. The group's Validators list is rewritten in place and the
' same group is returned, so only validators added before the call are affected.
Imports ixdeMex.Framework.Core.Collections

Namespace Validation

    Public Module ConditionValidatorExtensions

        <System.Runtime.CompilerServices.Extension()>
        Public Function [When](Of TSource As IValidatable, TTarget)(group As ITargetValidatorGroup(Of TSource, TTarget), ByVal condition As Func(Of TSource, Boolean), Optional ByVal appliesTo As ApplyConditionTo = ApplyConditionTo.AllValidators) As ITargetValidatorGroup(Of TSource, TTarget)

            ' The Object source is converted to TSource when the condition runs.
            Dim conditionFunc As Func(Of Object, Boolean) = Function(x) condition(x)

            Select Case appliesTo
                Case Validation.ApplyConditionTo.AllValidators
                    ' A validator already wrapped by an earlier When is wrapped again, so every
                    ' stacked condition must hold.
                    Dim validators = (From m In group.Validators Select New ConditionValidator(m, conditionFunc)).ToList
                    group.Validators.ReplaceAll(validators)
                Case Validation.ApplyConditionTo.CurrentValidator
                    ' Last throws on an empty group. The wrapper goes back at the end, so a
                    ' following CurrentValidator call wraps it again.
                    Dim currentValidator = group.Validators.Last
                    Dim conditionValidator = New ConditionValidator(currentValidator, conditionFunc)
                    group.Validators.Remove(currentValidator)
                    group.Validators.Add(conditionValidator)
                Case Else
                    Throw New NotSupportedException
            End Select

            Return group

        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function Unless(Of TSource As IValidatable, TTarget)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), ByVal condition As Func(Of TSource, Boolean), Optional ByVal appliesTo As ApplyConditionTo = ApplyConditionTo.AllValidators) As ITargetValidatorGroup(Of TSource, TTarget)
            Return group.When(Function(x) Not condition(x), appliesTo)
        End Function

    End Module

End Namespace
