' Offers the twelve month names of the current culture as options, each valued by its month
' number, 1 to 12.
Imports System.Globalization

Namespace Collections
  Public Class MonthOptionCollection
    Inherits OptionCollection(Of Integer)

    Public Sub New()
      MyBase.New(False, Nothing)

      Dim info As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat

      For index = 1 To 12
        ' GetMonthName also accepts 13 for thirteen-month calendars; the loop stops at 12.
        Add(info.GetMonthName(index), index, Nothing)
      Next

    End Sub

  End Class
End Namespace
