' Wraps a single item in a sequence.
Namespace Utilities

    Public NotInheritable Class EnumerableUtility
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Nothing gives an empty sequence, not a sequence holding one null element.
        ''' </summary>
        Public Shared Iterator Function [Yield](Of T)(ByVal item As T) As IEnumerable(Of T)
            If item IsNot Nothing Then Yield item
        End Function

    End Class
End Namespace
