Namespace Spatial

    ''' <summary>
    ''' A point in 3D space.
    ''' </summary>
    Public Structure Point3D

        Public Sub New(x As Double, y As Double, z As Double)
            _X = x
            _Y = y
            _Z = z
        End Sub

        ''' <summary>
        ''' The constructor sets the backing fields directly, so a point cannot change after
        ''' construction and every operator below returns a new point.
        ''' </summary>
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        ''' <summary>
        ''' The point with the smallest value on every axis.
        ''' </summary>
        Public Shared ReadOnly Property MinValue As New Point3D(Double.MinValue, Double.MinValue, Double.MinValue)

        ''' <summary>
        ''' The point with the largest value on every axis.
        ''' </summary>
        Public Shared ReadOnly Property MaxValue As New Point3D(Double.MaxValue, Double.MaxValue, Double.MaxValue)

        ''' <summary>
        ''' The smallest value of each axis of the two points.
        ''' </summary>
        Public Shared Sub Min(ByRef value1 As Point3D, ByRef value2 As Point3D, ByRef result As Point3D)
            ' Each axis is taken separately, so the result may equal neither input:
            ' Min((1,5,2),(3,0,4)) gives (1,0,2). A running minimum that starts from MaxValue
            ' takes the first point's values on every axis.
            result = New Point3D(System.Math.Min(value1.X, value2.X), System.Math.Min(value1.Y, value2.Y), System.Math.Min(value1.Z, value2.Z))
        End Sub

        ''' <summary>
        ''' The largest value of each axis of the two points.
        ''' </summary>
        Public Shared Sub Max(ByRef value1 As Point3D, ByRef value2 As Point3D, ByRef result As Point3D)
            result = New Point3D(System.Math.Max(value1.X, value2.X), System.Math.Max(value1.Y, value2.Y), System.Math.Max(value1.Z, value2.Z))
        End Sub

        ''' <summary>
        ''' Transforms the point as a row vector (x, y, z, 1) by the matrix and projects the result
        ''' back to w = 1.
        ''' </summary>
        Public Function TransformCoordinate(matrix As Matrix3D) As Point3D
            ' Row-vector convention: translation sits in the fourth row. With an identity matrix
            ' whose M41 is 2, the point (1,0,0) becomes (3,0,0) and tw stays 1.
            Dim tx = X * matrix.M11 + Y * matrix.M21 + Z * matrix.M31 + matrix.M41
            Dim ty = X * matrix.M12 + Y * matrix.M22 + Z * matrix.M32 + matrix.M42
            Dim tz = X * matrix.M13 + Y * matrix.M23 + Z * matrix.M33 + matrix.M43
            Dim tw = X * matrix.M14 + Y * matrix.M24 + Z * matrix.M34 + matrix.M44
            ' For affine matrices (M14, M24 and M34 zero, M44 one) tw is 1 and the division
            ' changes nothing. A tw of 0 does not throw; Double division gives infinite or NaN
            ' components.
            Return New Point3D(tx / tw, ty / tw, tz / tw)
        End Function

        Public Shared Operator +(point As Point3D, vector As Vector3D) As Point3D
            Return New Point3D(point.X + vector.X, point.Y + vector.Y, point.Z + vector.Z)
        End Operator

        Public Shared Operator -(point As Point3D, vector As Vector3D) As Point3D
            Return New Point3D(point.X - vector.X, point.Y - vector.Y, point.Z - vector.Z)
        End Operator

        Public Shared Operator -(point1 As Point3D, point2 As Point3D) As Vector3D
            Return New Vector3D(point1.X - point2.X, point1.Y - point2.Y, point1.Z - point2.Z)
        End Operator

        ''' <summary>
        ''' Points add component-wise, so 0.5 * (a + b) is the midpoint: (0,0,0) and (2,4,6) give
        ''' (1,2,3).
        ''' </summary>
        Public Shared Operator +(point1 As Point3D, point2 As Point3D) As Point3D
            Return New Point3D(point1.X + point2.X, point1.Y + point2.Y, point1.Z + point2.Z)
        End Operator

        Public Shared Operator *(scale As Double, point As Point3D) As Point3D
            Return New Point3D(scale * point.X, scale * point.Y, scale * point.Z)
        End Operator

        ''' <summary>
        ''' Delegates to the other overload, so both operand orders give the same point.
        ''' </summary>
        Public Shared Operator *(point As Point3D, scale As Double) As Point3D
            Return scale * point
        End Operator

        ''' <summary>
        ''' Plain = on Double: a point with a NaN component is &lt;&gt; itself. Equals below uses
        ''' Double.Equals, where NaN equals NaN.
        ''' </summary>
        Public Shared Operator =(point1 As Point3D, point2 As Point3D) As Boolean
            Return point1.X = point2.X AndAlso point1.Y = point2.Y AndAlso point1.Z = point2.Z
        End Operator

        Public Shared Operator <>(point1 As Point3D, point2 As Point3D) As Boolean
            Return Not (point1 = point2)
        End Operator

        ''' <summary>
        ''' Narrowing, so Option Strict code needs an explicit CType. The three components carry
        ''' over unchanged.
        ''' </summary>
        Public Shared Narrowing Operator CType(point As Point3D) As Vector3D
            Return New Vector3D(point.X, point.Y, point.Z)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is Point3D Then Return False
            Dim other = DirectCast(obj, Point3D)
            Return X.Equals(other.X) AndAlso Y.Equals(other.Y) AndAlso Z.Equals(other.Z)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Shifting the Y and Z hashes makes permuted points such as (1,2,3) and (3,2,1) likely
            ' to hash apart; a plain Xor of the three would always make them collide.
            Return X.GetHashCode() Xor (Y.GetHashCode() << 1) Xor (Z.GetHashCode() << 2)
        End Function

        Public Overrides Function ToString() As String
            ' Formats with the current culture, so a German culture shows 1.5 as "1,5", which
            ' blurs the comma separators.
            Return String.Format("({0}, {1}, {2})", X, Y, Z)
        End Function

    End Structure

End Namespace
