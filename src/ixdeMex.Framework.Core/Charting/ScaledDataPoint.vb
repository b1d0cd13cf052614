Imports ixdeMex.Framework.Core.Utilities


Namespace Charting

''' <summary>Represents a single point of data in a scaled coordinate system as well as the unscaled representation.</summary>
Public Structure ScaledDataPoint

    ''' <summary>Initializes this instance of the ScaledDataPoint structure.</summary>
    ''' <param name="x">The X coordinate of the point.</param>
    ''' <param name="y">The Y coordinate of the point.</param>
    ''' <param name="unscaledPoint">The unscaled point which corresponds to this data point.</param>
    Public Sub New(x As Double, y As Double, unscaledPoint As DataPoint)
        ' X and Y hold the scaled coordinates, while UnscaledPoint keeps the original point,
        ' including its Data.
        Me._X = x
        Me._Y = y
        Me._UnscaledPoint = unscaledPoint
    End Sub


    ''' <summary>Gets the X coordinate of the point.</summary>
    Public ReadOnly Property X As Double

    ''' <summary>Gets the Y coordinate of the point.</summary>
    Public ReadOnly Property Y As Double

    ''' <summary>Gets the unscaled representation of the point.</summary>
    Public ReadOnly Property UnscaledPoint As DataPoint


    ''' <summary>Gets a string which represents the current values of this object.</summary>
    ''' <returns>A string containing the values of this instance.</returns>
    Public Overrides Function ToString() As String
        ' Shows the unscaled coordinates but not the unscaled point's Data.
        Return String.Format("X: {0}, Y: {1}, Unscaled X: {2}, Unscaled Y: {3}", Me.X, Me.Y, Me.UnscaledPoint.X, Me.UnscaledPoint.Y)
    End Function

    ''' <summary>Gets whether or not this object is equal to another ScaledDataPoint object by comparing the values of all fields.</summary>
    ''' <param name="obj">The other object to compare to this ScaledDataPoint.</param>
    ''' <returns>True if the object has the same values or is the same instance as this ScaledDataPoint; False otherwise.</returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Equality also compares UnscaledPoint, and through it Data. Two points at the same scaled
        ' position but from different source points are therefore unequal.
        Return TypeOf obj Is ScaledDataPoint AndAlso Me = CType(obj, ScaledDataPoint)
    End Function

    ''' <summary>Gets a hash value for this instance.</summary>
    ''' <returns>An integer which represents the current field values.</returns>
    Public Overrides Function GetHashCode() As Integer
        Dim r As Long

        ' The 397L operand makes the multiplication Long, so it cannot trip VB's Integer overflow
        ' check.
        r = Me.X.GetHashCode() * 397L Xor Me.Y.GetHashCode()
        ' Folds in the unscaled point's hash, which already covers its coordinates and Data.
        r = r * 397 Xor Me.UnscaledPoint.GetHashCode()

        Return r.ToUncheckedInteger()
    End Function


    ''' <summary>Gets whether or not two ScaledDataPoint objects are equal, by comparing all field values.</summary>
    ''' <param name="p1">The first point to compare.</param>
    ''' <param name="p2">The second point to compare.</param>
    ''' <returns>True if the objects are equal; False otherwise.</returns>
    Public Shared Operator =(p1 As ScaledDataPoint, p2 As ScaledDataPoint) As Boolean
        ' Double comparison means a NaN coordinate never matches, so such a point is not even
        ' equal to itself.
        Return p1.X = p2.X _
            AndAlso p1.Y = p2.Y _
            AndAlso p1.UnscaledPoint = p2.UnscaledPoint
    End Operator

    ''' <summary>Gets whether or not two ScaledDataPoint objects are not equal, by comparing all field values.</summary>
    ''' <param name="p1">The first point to compare.</param>
    ''' <param name="p2">The second point to compare.</param>
    ''' <returns>True if the objects are not equal; False otherwise.</returns>
    Public Shared Operator <>(p1 As ScaledDataPoint, p2 As ScaledDataPoint) As Boolean
        Return Not (p1 = p2)
    End Operator

End Structure

End Namespace
