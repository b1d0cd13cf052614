Imports ixdeMex.Framework.Core.Converters
Imports Xunit

Public Class TypeConverterTests

    Public Class Survey
        Public Property Name As String
        Public Property Tags As String()
        ''' <summary>
        ''' Tags and Depths are an array and an interface-typed list, the two collection kinds that
        ''' the test checks are copied.
        ''' </summary>
        Public Property Depths As IList(Of Double)
    End Class

    <Fact>
    Public Sub Convert_CopiesArrayAndInterfaceTypedCollections()
        Dim source As New Survey With {.Name = "North", .Tags = {"a", "b"}, .Depths = New List(Of Double) From {1.5, 2.5}}

        ' Source and target are the same type, and the asserts compare values, element by element
        ' for the collections.
        Dim result = TypeConverter.Convert(Of Survey, Survey)(source)

        Assert.Equal("North", result.Name)
        Assert.Equal({"a", "b"}, result.Tags)
        Assert.Equal({1.5, 2.5}, result.Depths)
    End Sub

End Class
