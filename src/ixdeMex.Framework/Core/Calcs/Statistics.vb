' Computes the population standard deviation of a sequence of values.
Namespace Core.Calcs
Public Class Statistics

    Public Shared Function StDev(ByVal InputValues As IEnumerable(Of Double)) As Double

        ' Divides the squared deviations by the full count, not count minus one; an empty sequence
        ' throws here.
        Dim Average = InputValues.Average()

        'Calculate the standard deviation
        Return Math.Sqrt((From val In InputValues
                   Select (val - Average) * (val - Average)).Sum / _
         InputValues.Count)

    End Function

End Class
End Namespace
