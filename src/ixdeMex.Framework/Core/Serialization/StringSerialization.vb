Namespace Core.Serialization
''' <summary>
'''   Class help serializing a list.
''' </summary>
''' <remarks></remarks>
Public Class StringSerialization

  ''' <summary>
  ''' Joins values with bare commas and no trailing separator, so {3, 7} becomes "3,7" and an empty
  ''' list gives an empty string.
  ''' </summary>
  Public Shared Function ToCSV(ByVal ints As List(Of Long)) As String
    Dim output As String = ""
    For i As Integer = 0 To ints.Count - 1
      output &= ints(i).ToString
      If i < ints.Count - 1 Then
        output &= ","
      End If
    Next
    Return output
  End Function

  Public Shared Function FromCSV(ByVal inStr As String) As List(Of Long)
    Dim splitVals() As String = inStr.Split(","c)
    Dim output As New List(Of Long)
    For Each itm As String In splitVals
      ' Skipping empty pieces lets an empty input or doubled commas produce no entries instead of
      ' a parse failure; "3,,7" yields {3, 7}.
      If Not String.IsNullOrEmpty(itm) Then
        output.Add(Long.Parse(itm))
      End If
    Next
    Return output
  End Function

End Class
End Namespace
