' Supplies string-to-value converters that parse with the invariant culture, so numbers read the
' same whatever the machine's locale. A shared dictionary keyed by target type is filled once by
' the shared constructor with converters for String, Double, Integer, Long and Single. Every
' instance reads from that one dictionary.
Imports System.Globalization
Namespace Data
''' <summary>
''' String type converter provider that uses CultureInfo.Invariant.
''' 
''' This class is useful to read/write csv-type files independant of the locale settings. 
''' </summary>
Public Class InvariantCultureStringTypeConverterProvider
    Implements IStringTypeConverterProvider

#Region " Provider "
    Private Shared ReadOnly _Converters As Dictionary(Of System.Type, IStringTypeConverter)
    Private Shared Sub Register(Of TOutput)(converter As IStringTypeConverter(Of TOutput))
        If converter Is Nothing Then Throw New System.ArgumentNullException("converter")
        ' Indexer assignment replaces any converter already stored for the type, so re-registering
        ' a type keeps the last one.
        _Converters(GetType(TOutput)) = converter
    End Sub
    Shared Sub New()
        _Converters = New Dictionary(Of System.Type, IStringTypeConverter)
        Register(Of String)(New DelegateTypeConverter(Of String)(
                                   Function(x) x))
        ' Double.Parse's default style allows group separators, so "1,5" reads as 15 while "1.5"
        ' reads as 1.5.
        Register(Of Double)(New DelegateTypeConverter(Of Double)(
                                   Function(x) Double.Parse(x, CultureInfo.InvariantCulture)))
        Register(Of Integer)(New DelegateTypeConverter(Of Integer)(
                                   Function(x) Integer.Parse(x, CultureInfo.InvariantCulture)))
        Register(Of Long)(New DelegateTypeConverter(Of Long)(
                                   Function(x) Long.Parse(x, CultureInfo.InvariantCulture)))
        Register(Of Single)(New DelegateTypeConverter(Of Single)(
                                   Function(x) Single.Parse(x, CultureInfo.InvariantCulture)))
    End Sub

    Public Function GetConverter(Of TOutput)() As IStringTypeConverter(Of TOutput) _
        Implements IStringTypeConverterProvider.GetConverter

        Dim output As IStringTypeConverter = Nothing
        ' Any type without a registered converter, such as Decimal or Boolean, raises
        ' NotSupportedException rather than returning Nothing.
        If Not _Converters.TryGetValue(GetType(TOutput), output) Then
            Throw New System.NotSupportedException(String.Format("No converter has been registered for type {0}", GetType(TOutput)))
        End If
        Return CType(output, IStringTypeConverter(Of TOutput))

    End Function
#End Region

End Class
End Namespace
