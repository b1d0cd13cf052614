Namespace MVVM
''' <summary>
''' A field holding a typed value that can also be validated.
''' </summary>
Public Interface IValueField : Inherits IField, Core.Validation.IValidate

    ''' <summary>
    ''' Gets the type of <see cref="IValueField.Value">Value</see>.
    ''' </summary>
    ReadOnly Property ValueType() As System.Type

End Interface
End Namespace
