' Holds at each position the source index of the item shown there. Its methods shift the stored
' values when source items move, are inserted or are removed, so the mapping stays in step with
' the source.
Namespace Collections
  Friend Class IndexToSourceIndexMap
    Inherits List(Of Integer)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Moving from 2 to 5 shifts stored values 3 to 5 down by one. Moving from 5 to 2 shifts values
    ''' 2 to 4 up by one. The entry holding the old index is outside both ranges and stays
    ''' unchanged.
    ''' </summary>
    Public Sub MoveSourceIndexInMap(oldSourceIndex As Integer, newSourceIndex As Integer)
      If newSourceIndex > oldSourceIndex Then
        ShiftSourceIndicesInRange(oldSourceIndex + 1, newSourceIndex + 1, -1)
      Else
        ShiftSourceIndicesInRange(newSourceIndex, oldSourceIndex, 1)
      End If
    End Sub

    ''' <summary>
    ''' The range is half-open: rangeStart is included and rangeStop is not.
    ''' </summary>
    Public Sub ShiftSourceIndicesInRange(rangeStart As Integer, rangeStop As Integer, value As Integer)
      For index As Integer = 0 To Count - 1
        Dim sourceIndex As Integer = Me(index)

        If sourceIndex >= rangeStart AndAlso sourceIndex < rangeStop Then
          Me(index) += value
        End If
      Next
    End Sub

    Public Sub ShiftIndicesAtOrOverThreshold(threshold As Integer, value As Integer)
      For i As Integer = 0 To Count - 1

        If Me(i) >= threshold Then
          Me(i) += value
        End If

      Next
    End Sub

    Public Function GetIndexFromSourceIndex(sourceIndex As Integer) As Integer
      ' The search is linear and returns -1 when no position maps to sourceIndex.
      Return IndexOf(sourceIndex)
    End Function
  End Class
End Namespace
