Namespace Data
''' <summary>
''' Represents a type converter that invokes a method to perform the data conversion.
''' </summary>
''' <typeparam name="TProperty">Type of the value returned of the conversion</typeparam>
Public Class DelegateTypeConverter(Of TProperty)
    Implements IStringTypeConverter(Of TProperty)

#Region " Constructor "
    Public Sub New(method As System.Func(Of String, TProperty))
        ' Rejecting null here means Convert never has to check the delegate.
        If method Is Nothing Then Throw New System.ArgumentNullException("method")
        Me._Method = method
    End Sub
#End Region

#Region " Convert "
    Private ReadOnly _Method As System.Func(Of String, TProperty)
    Public Function Convert(input As String) As TProperty Implements IStringTypeConverter(Of TProperty).Convert
        ' Exceptions from the delegate, such as parse errors, reach the caller unchanged.
        Return Me._Method(input)
    End Function
#End Region

End Class
End Namespace
