Namespace Charting


''' <summary>A value range with a separate range for both X and Y.</summary>
Public Structure XYDataRange

    ''' <summary>Initializes this instance of XYDataRange.</summary>
    ''' <param name="xRange">The range for the X bounds of the item.</param>
    ''' <param name="yRange">The range for the Y bounds of the item.</param>
    Public Sub New(xRange As DataRange, yRange As DataRange)
        ' The ranges are stored as given, so an Invalid range here means no point can fall within
        ' it.
        Me._XRange = xRange
        Me._YRange = yRange
    End Sub


    ''' <summary>The range of values for the X bounds of the item.</summary>
    Public ReadOnly Property XRange As DataRange

    ''' <summary>The range of values for the Y bounds of the item.</summary>
    Public ReadOnly Property YRange As DataRange


    ''' <summary>Returns a value indicating if the given point exists within the range bound by these ranges.</summary>
    ''' <param name="point">The point to determine if it is within this area.</param>
    ''' <returns>True if the point is within the range; False otherwise.</returns>
    Public Function IsPointWithin(point As DataPoint) As Boolean
        ' Both axes use inclusive bounds. A NaN coordinate, or a NaN bound on either range, means
        ' the point is never within.
        If (Not Me.XRange.IsWithin(point.X)) Then
            Return False
        ElseIf (Not Me.YRange.IsWithin(point.Y)) Then
            Return False
        Else
            Return True
        End If
    End Function

End Structure

End Namespace
