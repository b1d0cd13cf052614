Namespace Validation

    ''' <summary>
    ''' Adds rules that keep a numeric value within start and end bounds.
    ''' </summary>
    Public Module RangeValidatorExtensions
        ''' <summary>
        ''' Validates that the value is between the start and end values
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object on which to validate this rule.</typeparam>
        ''' <typeparam name="TTarget">The type of the target object on which to validate this rule.</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <param name="startValue">The inclusive start value.</param>
        ''' <param name="endValue">The inclusive end value.</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function RangeInclusive(Of TSource As IValidatable, TTarget)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), startValue As Object, endValue As Object, Optional ByVal message As String = Nothing) As ITargetValidatorGroup(Of TSource, TTarget)
            ' The fixed bounds are captured once and ignore the source. Both bounds must convert
            ' to Double when the rule runs. Without a message, a failure reads like "1 - 10".
            group.Validators.Add(New RangeValidator(Function(x) startValue, Function(x) endValue, message, True))
            Return group
        End Function

        ''' <summary>
        ''' Validates that the value is between the start and end values
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object on which to validate this rule.</typeparam>
        ''' <typeparam name="TTarget">The type of the target object on which to validate this rule.</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <param name="startValue">The exclusive start value.</param>
        ''' <param name="endValue">The exclusive end value.</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function RangeExclusive(Of TSource As IValidatable, TTarget)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), startValue As Object, endValue As Object, Optional ByVal message As String = Nothing) As ITargetValidatorGroup(Of TSource, TTarget)
            ' The same as RangeInclusive with fixed values, except the bounds themselves fail.
            ' With bounds 1 and 10, values 2 through 9 pass, while 1 and 10 fail.
            group.Validators.Add(New RangeValidator(Function(x) startValue, Function(x) endValue, message, False))
            Return group
        End Function

        ''' <summary>
        ''' Validates that the value is between the start and end values
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object on which to validate this rule.</typeparam>
        ''' <typeparam name="TTarget">The type of the target object on which to validate this rule.</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <param name="startValueGetter">The function used to get the inclusive start value</param>
        ''' <param name="endValueGetter">The function usedto get the inclusive end value</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function RangeInclusive(Of TSource As IValidatable, TTarget)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), startValueGetter As Func(Of TSource, Object), endValueGetter As Func(Of TSource, Object), Optional ByVal message As String = Nothing) As ITargetValidatorGroup(Of TSource, TTarget)
            ' The getters run on every validation, so the bounds can depend on other properties of
            ' the source. Each must return a value that converts to Double; a null bound converts
            ' to 0.
            group.Validators.Add(New RangeValidator(Function(x) startValueGetter(x), Function(x) endValueGetter(x), message, True))
            Return group
        End Function

        ''' <summary>
        ''' Validates that the value is between the start and end values
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object on which to validate this rule.</typeparam>
        ''' <typeparam name="TTarget">The type of the target object on which to validate this rule.</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <param name="startValueGetter">The function used to get the exclusive start value</param>
        ''' <param name="endValueGetter">The function used to get the exclusive end value</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function RangeExclusive(Of TSource As IValidatable, TTarget)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), startValueGetter As Func(Of TSource, Object), endValueGetter As Func(Of TSource, Object), Optional ByVal message As String = Nothing) As ITargetValidatorGroup(Of TSource, TTarget)
            ' Exclusive version of the getter-based range: a value equal to either bound fails.
            ' Bounds are read again from the source each time the rule runs, so changing those
            ' properties changes the accepted range without re-adding the rule.
            group.Validators.Add(New RangeValidator(Function(x) startValueGetter(x), Function(x) endValueGetter(x), message, False))
            Return group
        End Function

    End Module

End Namespace
