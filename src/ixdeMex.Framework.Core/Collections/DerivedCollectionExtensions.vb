' Builds a derived collection whose values are the source items themselves: an optional callback
' configures the builder, which then builds with an identity selector.
Namespace Collections
Public Module DerivedCollectionExtensions

    Public Function CreateDerivedCollection(Of TSource)(source As IEnumerable(Of TSource), Optional options As Action(Of IDerivedCollectionBuilder(Of TSource, TSource)) = Nothing) As IDerivedCollection(Of TSource, TSource)
        Dim builder = New DerivedCollectionBuilder(Of TSource, TSource)
        options?.Invoke(builder)
        Return builder.Build(source, Function(x) x)
    End Function

End Module
End Namespace
