Imports ixdeMex.Framework.Core.Utilities


Namespace Charting


''' <summary>Represents a single point of data in two-dimensional space.</summary>
Public Structure DataPoint

    ''' <summary>Initializes this instance of DataPoint.</summary>
    ''' <param name="x">The X coordinate for the point.</param>
    ''' <param name="y">The Y coordinate for the point.</param>
    ''' <param name="data">Any additional data which may be associated with the point.</param>
    Public Sub New(x As Double, y As Double, Optional data As Object = Nothing)
        Me._X = x
        Me._Y = y
        Me.Data = data
    End Sub

    ''' <summary>Initializes this instance of DataPoint, using DateTime to represent the X coordinate.</summary>
    ''' <param name="x">The X coordinate for the point.</param>
    ''' <param name="y">The Y coordinate for the point.</param>
    ''' <param name="data">Any additional data which may be associated with the point.</param>
    Public Sub New(x As DateTime, y As Double, Optional data As Object = Nothing)
        ' Ticks are stored as a Double, which holds integers exactly only up to about 9e15.
        ' Present-day tick counts are far larger, so a round trip through XDateTime can differ by
        ' up to a few hundred ticks.
        Me.New(x.Ticks, y, data)
    End Sub

    ''' <summary>Initializes this instance of DataPoint, using DateTime to represent the Y coordinate.</summary>
    ''' <param name="x">The X coordinate for the point.</param>
    ''' <param name="y">The Y coordinate for the point.</param>
    ''' <param name="data">Any additional data which may be associated with the point.</param>
    Public Sub New(x As Double, y As DateTime, Optional data As Object = Nothing)
        ' Ticks are stored as a Double, which holds integers exactly only up to about 9e15.
        ' Present-day tick counts are far larger, so a round trip through YDateTime can differ by
        ' up to a few hundred ticks.
        Me.New(x, y.Ticks, data)
    End Sub


    ''' <summary>The X coordinate for the point.</summary>
    Public ReadOnly Property X As Double

    ''' <summary>The Y coordinate for the point.</summary>
    Public ReadOnly Property Y As Double

    ''' <summary>Additional data to associated with the data point.</summary>
    Public Property Data As Object


    ''' <summary>Converts the X coordinate to a date-time object, assuming it was initially a date-time.</summary>
    Public Function XDateTime() As Date
        ' A negative X is not a valid tick count, so the DateTime constructor throws.
        Return New DateTime(CLng(X))
    End Function

    ''' <summary>Converts the Y coordinate to a date-time object, assuming it was initially a date-time.</summary>
    Public Function YDateTime() As Date
        ' A negative Y is not a valid tick count, so the DateTime constructor throws.
        Return New DateTime(CLng(Y))
    End Function


    ''' <summary>Returns a string which represents the current values of this object.</summary>
    Public Overrides Function ToString() As String
        Return String.Format("X: {0}, Y: {1}", Me.X, Me.Y)
    End Function

    ''' <summary>Gets whether or not this object is equal to another DataPoint object by comparing the values of all fields.</summary>
    ''' <param name="obj">The other object to compare to this DataPoint.</param>
    ''' <returns>True if the object has the same values or is the same instance as this DataPoint; False otherwise.</returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Equality includes Data through Object.Equals, so two points at the same coordinates with
        ' different Data are not equal.
        Return (TypeOf obj Is DataPoint) AndAlso Me = CType(obj, DataPoint)
    End Function

    ''' <summary>Gets a hash value for this instance.</summary>
    ''' <returns>An integer which represents the current field values.</returns>
    Public Overrides Function GetHashCode() As Integer
        ' Hashes are combined in a Long so that multiplying by 397 cannot trigger VB's Integer
        ' overflow check. ToUncheckedInteger folds the result back to Integer.
        Dim r As Long

        r = Me.X.GetHashCode()
        r = r * 397 Xor Me.Y.GetHashCode()

        ' A Nothing Data adds nothing to the hash. This matches Object.Equals, which treats two
        ' Nothing values as equal.
        If (Me.Data IsNot Nothing) Then
            r = r * 397 Xor Me.Data.GetHashCode()
        End If

        Return r.ToUncheckedInteger()
    End Function


    ''' <summary>Gets whether or not two DataPoint objects are equal, by comparing all field values.</summary>
    ''' <param name="p1">The first point to compare.</param>
    ''' <param name="p2">The second point to compare.</param>
    ''' <returns>True if the objects are equal; False otherwise.</returns>
    Public Shared Operator =(p1 As DataPoint, p2 As DataPoint) As Boolean
        ' Double comparison means a NaN coordinate never matches, so such a point is not even
        ' equal to itself.
        Return p1.X = p2.X _
            AndAlso p1.Y = p2.Y _
            AndAlso Object.Equals(p1.Data, p2.Data)
    End Operator

    ''' <summary>Gets whether or not two DataPoint objects are not equal, by comparing all field values.</summary>
    ''' <param name="p1">The first point to compare.</param>
    ''' <param name="p2">The second point to compare.</param>
    ''' <returns>True if the objects are not equal; False otherwise.</returns>
    Public Shared Operator <>(p1 As DataPoint, p2 As DataPoint) As Boolean
        Return Not (p1 = p2)
    End Operator
End Structure

End Namespace
