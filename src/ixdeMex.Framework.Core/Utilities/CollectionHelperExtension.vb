' Extension that treats two sequences as equal when their counts match and each item of the first
' occurs in the second; two Nothing sequences count as equal.
Namespace Utilities

Public Module CollectionHelperExtension

    ''' <summary>
    ''' Returns if all items inside a collection are equal
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ItemsEqual(Of T)(ByVal collection1 As IEnumerable(Of T), ByVal collection2 As IEnumerable(Of T)) As Boolean
        If ((collection1 Is Nothing) AndAlso (collection2 Is Nothing)) Then
            Return True
        ElseIf ((collection1 Is Nothing) OrElse (collection2 Is Nothing)) Then
            Return False
        ElseIf collection1.Count <> collection2.Count Then
            Return False
        Else
            ' Only membership is checked: {1,1,2} and {1,2,2} pass, because the counts match and
            ' each item of the first occurs somewhere in the second.
            For Each item As T In collection1
                If (Not collection2.Contains(item)) Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

End Module

End Namespace
