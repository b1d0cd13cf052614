Namespace Charting


''' <summary>Represents a numeric range.</summary>
Public Structure DataRange

    ''' <summary>Creates a DataRange from two values in either order.</summary>
    ''' <param name="value1">The value to use as one end of the range.</param>
    ''' <param name="value2">The value to use as the other end of the range.</param>
    ''' <returns>A range which encompasses the values given, in the order needed.</returns>
    Public Shared Function FromValues(value1 As Double, value2 As Double) As DataRange
        ' Comparisons with NaN are False, so value2 becomes Min. For example, FromValues(NaN, 3)
        ' gives (3, NaN), and FromValues(3, NaN) gives (NaN, 3). Equal values give the same range
        ' either way.
        If (value1 < value2) Then
            Return New DataRange(value1, value2)
        Else
            Return New DataRange(value2, value1)
        End If
    End Function


    ''' <summary>Initializes this instance of DataRange.</summary>
    ''' <param name="min">The minimum value for the range.</param>
    ''' <param name="max">The maximum value for the range.</param>
    Public Sub New(min As Double, max As Double)
        ' Order is not checked, so Min greater than Max is stored as given and IsValid reports it
        ' as invalid.
        Me._Min = min
        Me._Max = max
    End Sub

    ''' <summary>Initializes this instance of DataRange.</summary>
    ''' <param name="min">The minimum value for the range. A value of Nothing will result in a NaN minimum.</param>
    ''' <param name="max">The maximum value for the range. A value of Nothing will result in a NaN maximum.</param>
    Public Sub New(min As Double?, max As Double?)
        ' A missing bound becomes NaN, the same as Invalid, so + skips it in favour of the other
        ' range's bound.
        If (min.HasValue) Then
            Me._Min = min.Value

        Else
            Me._Min = Double.NaN
        End If

        If (max.HasValue) Then
            Me._Max = max.Value
        Else
            Me._Max = Double.NaN
        End If
    End Sub


    ''' <summary>An invalid range. Min and Max will return NaN. A range will return false for IsValId().</summary>
    Public Shared ReadOnly Property Invalid As DataRange
        Get
            Return _Invalid
        End Get
    End Property
    ''' <summary>
    ''' DataRange is a structure, so Invalid hands out copies and callers cannot change the shared
    ''' value.
    ''' </summary>
    Private Shared _Invalid As New DataRange(Double.NaN, Double.NaN)


    ''' <summary>The minimum value of the range.</summary>
    Public ReadOnly Property Min As Double
        Get
            Return _Min
        End Get
    End Property
    Private _Min As Double

    ''' <summary>The maximum value of the range.</summary>
    Public ReadOnly Property Max As Double
        Get
            Return _Max
        End Get
    End Property
    Private _Max As Double


    ''' <summary>The difference between the Min and Max values.</summary>
    Public ReadOnly Property Range As Double
        Get
            ' For example, (2, 5) gives 3. Infinite bounds can still give NaN or Infinity.
            If (Double.IsNaN(Me.Min) OrElse Double.IsNaN(Me.Max)) Then
                Return Double.NaN
            Else
                Return Me.Max - Me.Min
            End If
        End Get
    End Property


    ''' <summary>The center point of the range.</summary>
    Public ReadOnly Property Center As Double
        Get
            ' For example, (2, 5) gives 5 / 2... that is, 3 / 2 + 2 = 3.5. Any NaN bound makes the
            ' center NaN.
            Return (Me.Range / 2) + Me.Min
        End Get
    End Property


    ''' <summary>Gets whether or not the range represents a valid range of numbers, taking NaN, Infinity, and the min/max values for Double into account.</summary>
    ''' <returns>True if the range is valid; False otherwise.</returns>
    ''' <remarks>A range which returns False for this will still compare greater/less than/equal to other ranges, but the means used to do so are unspecified and may change in releases, so should not be relied upon for such comparisons.</remarks>
    Public Function IsValid() As Boolean
        ' Infinities and the extreme Double values count as invalid. A zero-width range such as
        ' (4, 4) passes here, unlike with IsValidAndHasDimensions.
        If (Double.IsNaN(Me.Min) _
                OrElse Double.IsNaN(Me.Max) _
                OrElse Double.IsInfinity(Me.Min) _
                OrElse Double.IsInfinity(Me.Max) _
                OrElse Me.Min = Double.MinValue _
                OrElse Me.Max = Double.MinValue _
                OrElse Me.Min = Double.MaxValue _
                OrElse Me.Max = Double.MaxValue) Then
            Return False
        Else
            Return Me.Min <= Me.Max
        End If
    End Function

    ''' <summary>Gets whether or not the range has both bounds and a range greater than 0, taking NaN and 0-range ranges into account.</summary>
    ''' <returns>True if neither bound is NaN and the range is greater than 0; False otherwise.</returns>
    Public Function IsValidAndHasDimensions() As Boolean
        ' Infinities are not rejected here, so (0, Infinity) passes this check but fails IsValid.
        If (Double.IsNaN(Me.Min) OrElse Double.IsNaN(Me.Max)) Then
            Return False
        Else
            Return Me.Min < Me.Max
        End If
    End Function

    ''' <summary>Returns a value indicating if the given value exists within the range.</summary>
    ''' <param name="value">The value to determine if it is within this range.</param>
    ''' <returns>True if the value is within the range; False otherwise.</returns>
    Public Function IsWithin(value As Double) As Boolean
        ' Both ends are inclusive. A NaN bound or NaN value returns False.
        Return (value >= Me.Min AndAlso value <= Me.Max)
    End Function

    ''' <summary>Returns a new range which is limited to the range specified.</summary>
    ''' <param name="min">The minimum value which should be possible in the updated range.</param>
    ''' <param name="max">The maximum value which should be possible in the updated range.</param>
    ''' <returns>A copy of the current range which is restricted to the bounds if needed.</returns>
    Public Function RestrictTo(min As Double, max As Double) As DataRange
        ' Works on a copy, so this range is unchanged. For example, (0, 100) restricted to (10,
        ' 50) gives (10, 50). A range entirely outside the limits, such as (60, 80), becomes (60,
        ' 50), with Min above Max. NaN bounds are never replaced.
        Dim r = New DataRange(Me.Min, Me.Max)

        If (r.Min < min) Then
            r._Min = min
        End If

        If (r.Max > max) Then
            r._Max = max
        End If

        Return r
    End Function


    ''' <summary>Gets whether or not this object is equal to another DataRange object by comparing the values for Min and Max.  Ranges with NaN minimum/maximum values are also checked against each other.</summary>
    ''' <param name="obj">The other object to compare to this DataRange.</param>
    ''' <returns>True if the Min and Max values match or if both ranges have NaN Min and Max values; False otherwise.</returns>
    ''' <remarks>Min and Max values of Double.NaN must both be present in both ranges in order to return True.  If only one side has an Infinity value, this function will return False.</remarks>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Unlike =, this treats two all-NaN ranges as equal, so Invalid.Equals(Invalid) is True
        ' while Invalid = Invalid is False. A partly NaN range such as (NaN, 3) is not equal even
        ' to a copy of itself.
        If (Not TypeOf obj Is DataRange) Then
            Return False
        Else
            With CType(obj, DataRange)
                Return (Me.Min = .Min AndAlso Me.Max = .Max) _
                    OrElse (Double.IsNaN(Me.Min) AndAlso Double.IsNaN(.Min) AndAlso Double.IsNaN(Me.Max) AndAlso Double.IsNaN(.Max))
            End With
        End If
    End Function

    ''' <summary>Gets a hash value for this instance.</summary>
    ''' <returns>An integer which represents the current field values.</returns>
    Public Overrides Function GetHashCode() As Integer
        ' Xor is symmetric, so (a, b) and (b, a) hash the same.
        Return Me.Min.GetHashCode() Xor Me.Max.GetHashCode()
    End Function


    ''' <summary>Gets whether or not two DataRange objects are equal, by comparing all field values.</summary>
    ''' <param name="r1">The first range to compare.</param>
    ''' <param name="r2">The second range to compare.</param>
    ''' <returns>True if the objects are equal; False otherwise.</returns>
    Public Shared Operator =(r1 As DataRange, r2 As DataRange) As Boolean
        ' Plain Double comparison, so any NaN bound gives False, even for Invalid against itself.
        ' Use Equals when NaN ranges must match.
        Return r1.Min = r2.Min AndAlso r1.Max = r2.Max
    End Operator

    ''' <summary>Gets whether or not two DataRange objects are not equal, by comparing all field values.</summary>
    ''' <param name="r1">The first range to compare.</param>
    ''' <param name="r2">The second range to compare.</param>
    ''' <returns>True if the objects are not equal; False otherwise.</returns>
    Public Shared Operator <>(r1 As DataRange, r2 As DataRange) As Boolean
        Return Not (r1 = r2)
    End Operator

    ''' <summary>Combines two ranges together into a single range.</summary>
    ''' <param name="r1">The first range to combine.</param>
    ''' <param name="r2">The second range to combine.</param>
    ''' <returns>A range which combines the extents of both ranges.</returns>
    Public Shared Operator +(r1 As DataRange, r2 As DataRange) As DataRange
        ' This is the union of extents, not a sum, and any gap between the ranges is included. For
        ' example, (1, 3) + (2, 5) = (1, 5) and (1, 2) + (5, 6) = (1, 6). A NaN bound yields to
        ' the other side, so (NaN, 3) + (2, NaN) = (2, 3).
        Dim min, max As Double

        If (Not Double.IsNaN(r1.Min) AndAlso Not Double.IsNaN(r2.Min)) Then
            min = Math.Min(r1.Min, r2.Min)
        ElseIf (Double.IsNaN(r1.Min)) Then
            min = r2.Min
        Else
            min = r1.Min
        End If

        If (Not Double.IsNaN(r1.Max) AndAlso Not Double.IsNaN(r2.Max)) Then
            max = Math.Max(r1.Max, r2.Max)
        ElseIf (Double.IsNaN(r1.Max)) Then
            max = r2.Max
        Else
            max = r1.Max
        End If

        Return New DataRange(min, max)
    End Operator

    ''' <summary>Shifts a range by a specific value by increasing both the minimum and maximum values by the given amount.</summary>
    ''' <param name="range">The range to shift.</param>
    ''' <param name="value">The value by which to increase the bounds of the range.</param>
    ''' <returns>A range whose maximum and minimum are adjusted by the given value.</returns>
    Public Shared Operator +(range As DataRange, value As Double) As DataRange
        ' Shifts rather than widens. For example, (1, 3) + 2 = (3, 5). NaN bounds stay NaN.
        Return New DataRange(range.Min + value, range.Max + value)
    End Operator

    ''' <summary>Shifts a range by a specific value by decreasing both the minimum and maximum values by the given amount.</summary>
    ''' <param name="range">The range to shift.</param>
    ''' <param name="value">The value by which to decrease the bounds of the range.</param>
    ''' <returns>A range whose minimum and maximum are adjusted by the given value.</returns>
    Public Shared Operator -(range As DataRange, value As Double) As DataRange
        ' Shifts rather than narrows. For example, (1, 3) - 2 = (-1, 1). NaN bounds stay NaN.
        Return New DataRange(range.Min - value, range.Max - value)
    End Operator


    ''' <summary>Gets a string which represents the current values of this object.</summary>
    ''' <returns>A string containing the values of this instance.</returns>
    Public Overrides Function ToString() As String
        Return String.Format("Min: {0}, Max: {1}", Me.Min, Me.Max)
    End Function
End Structure

End Namespace
