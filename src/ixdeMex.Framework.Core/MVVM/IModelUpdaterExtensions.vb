Imports System.Linq.Expressions
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Utilities

Namespace MVVM
Public Module IModelUpdaterExtensions
    ''' <summary>
    ''' Defines a new input field that is bound to an existing model through lambda expressions
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function CreateInputField(Of TModel, TField)(target As IModelUpdater(Of TModel), propertyExpression As Expression(Of Func(Of TModel, TField)), label As String, Optional description As String = Nothing) As InputField
        'Create the field
        Dim getter As Func(Of TModel, TField) = propertyExpression.Compile()
        ' Both delegates are compiled once here, not on every load or save.
        Dim setter As Action(Of TModel, TField) = PropertyHelper.CreateSetter(propertyExpression).Compile()

        'define the field
        Dim field As New InputField(Of TField)(label, Nothing, description)

        'During loading populate the field with the current model value
        target.WhenLoading.Select(getter).Subscribe(Sub(x) field.Value = x)

        'During saving populate the model with the current field value
        target.WhenSaving.Subscribe(Sub(x) setter.Invoke(x, field.Value))

        ' Each WhenLoading emission overwrites the field with the model value and drops any
        ' unsaved edits. Each WhenSaving emission writes the field value into the model it
        ' carries.
        Return field
    End Function
End Module
End Namespace
