Namespace Spatial

    ''' <summary>
    ''' A direction and length in 3D space.
    ''' </summary>
    Public Structure Vector3D

        Public Sub New(x As Double, y As Double, z As Double)
            _X = x
            _Y = y
            _Z = z
        End Sub

        ''' <summary>
        ''' Like Point3D, the constructor sets the backing fields, so a vector is immutable.
        ''' </summary>
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public ReadOnly Property Length As Double
            Get
                ' Euclidean length: (3,4,0) gives 5. Components near Double.MaxValue overflow the
                ' squares to Infinity.
                Return System.Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        ''' <summary>
        ''' The vector of length 1 with the same direction. The zero vector stays as it is.
        ''' </summary>
        Public Function Normalize() As Vector3D
            Dim l = Length
            ' Only an exact zero is kept, which avoids 0/0 NaN components. Very short vectors are
            ' still divided.
            If l = 0 Then Return Me
            Return New Vector3D(X / l, Y / l, Z / l)
        End Function

        Public Shared Function CrossProduct(vector1 As Vector3D, vector2 As Vector3D) As Vector3D
            ' CrossProduct((1,0,0),(0,1,0)) gives (0,0,1). Swapping the arguments negates the
            ' result, which is perpendicular to both inputs.
            Return New Vector3D(vector1.Y * vector2.Z - vector1.Z * vector2.Y,
                                vector1.Z * vector2.X - vector1.X * vector2.Z,
                                vector1.X * vector2.Y - vector1.Y * vector2.X)
        End Function

        Public Shared Function DotProduct(vector1 As Vector3D, vector2 As Vector3D) As Double
            ' Zero for perpendicular vectors. DotProduct(v, v) equals Length squared.
            Return vector1.X * vector2.X + vector1.Y * vector2.Y + vector1.Z * vector2.Z
        End Function

        Public Shared Operator -(vector As Vector3D) As Vector3D
            Return New Vector3D(-vector.X, -vector.Y, -vector.Z)
        End Operator

        Public Shared Operator +(vector1 As Vector3D, vector2 As Vector3D) As Vector3D
            Return New Vector3D(vector1.X + vector2.X, vector1.Y + vector2.Y, vector1.Z + vector2.Z)
        End Operator

        Public Shared Operator -(vector1 As Vector3D, vector2 As Vector3D) As Vector3D
            Return New Vector3D(vector1.X - vector2.X, vector1.Y - vector2.Y, vector1.Z - vector2.Z)
        End Operator

        Public Shared Operator *(vector As Vector3D, scale As Double) As Vector3D
            Return New Vector3D(vector.X * scale, vector.Y * scale, vector.Z * scale)
        End Operator

        Public Shared Operator *(scale As Double, vector As Vector3D) As Vector3D
            ' Delegates, so both operand orders give the same vector.
            Return vector * scale
        End Operator

        Public Shared Operator =(vector1 As Vector3D, vector2 As Vector3D) As Boolean
            ' Exact comparison on Double, so a vector with a NaN component is <> itself, unlike
            ' Equals.
            Return vector1.X = vector2.X AndAlso vector1.Y = vector2.Y AndAlso vector1.Z = vector2.Z
        End Operator

        Public Shared Operator <>(vector1 As Vector3D, vector2 As Vector3D) As Boolean
            Return Not (vector1 = vector2)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is Vector3D Then Return False
            Dim other = DirectCast(obj, Vector3D)
            Return X.Equals(other.X) AndAlso Y.Equals(other.Y) AndAlso Z.Equals(other.Z)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor (Y.GetHashCode() << 1) Xor (Z.GetHashCode() << 2)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("({0}, {1}, {2})", X, Y, Z)
        End Function

    End Structure

End Namespace
