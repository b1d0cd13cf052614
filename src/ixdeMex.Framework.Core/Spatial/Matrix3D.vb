Namespace Spatial

    ''' <summary>
    ''' A 4x4 transform for points taken as row vectors (x, y, z, 1): the translation is in the last
    ''' row, and Append applies another transform after this one.
    ''' </summary>
    Public Structure Matrix3D

        ''' <summary>
        ''' Mij is the entry in row i and column j; the fields are public and can be changed
        ''' directly.
        ''' </summary>
        Public M11, M12, M13, M14 As Double
        Public M21, M22, M23, M24 As Double
        Public M31, M32, M33, M34 As Double
        Public M41, M42, M43, M44 As Double

        ''' <summary>
        ''' The sixteen arguments are given row by row, so the last four form the translation row.
        ''' </summary>
        Public Sub New(m11 As Double, m12 As Double, m13 As Double, m14 As Double,
                       m21 As Double, m22 As Double, m23 As Double, m24 As Double,
                       m31 As Double, m32 As Double, m33 As Double, m34 As Double,
                       m41 As Double, m42 As Double, m43 As Double, m44 As Double)
            Me.M11 = m11 : Me.M12 = m12 : Me.M13 = m13 : Me.M14 = m14
            Me.M21 = m21 : Me.M22 = m22 : Me.M23 = m23 : Me.M24 = m24
            Me.M31 = m31 : Me.M32 = m32 : Me.M33 = m33 : Me.M34 = m34
            Me.M41 = m41 : Me.M42 = m42 : Me.M43 = m43 : Me.M44 = m44
        End Sub

        ''' <summary>
        ''' Being a structure, Identity hands each caller a copy, so changing fields of that copy
        ''' never alters Identity itself.
        ''' </summary>
        Public Shared ReadOnly Property Identity As New Matrix3D(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1)

        Public ReadOnly Property IsIdentity As Boolean
            Get
                ' Comparison is exact, so a product that should be the identity but carries
                ' rounding error, such as 0.9999999999 on the diagonal, is not reported as
                ' identity.
                Return Me = Identity
            End Get
        End Property

        ''' <summary>
        ''' Makes this matrix the transform of this one followed by the given one.
        ''' </summary>
        Public Sub Append(matrix As Matrix3D)
            ' The whole product is computed before any field is written, because each result entry
            ' reads several entries of Me that overwriting in place would corrupt. With row
            ' vectors, Me * matrix applies Me first: appending a scale of 2 to a translation by 1
            ' along x moves the origin to (1,0,0) and then to (2,0,0), and the new M41 is 1*2 +
            ' 1*0 = 2.
            Dim r = Me * matrix
            M11 = r.M11 : M12 = r.M12 : M13 = r.M13 : M14 = r.M14
            M21 = r.M21 : M22 = r.M22 : M23 = r.M23 : M24 = r.M24
            M31 = r.M31 : M32 = r.M32 : M33 = r.M33 : M34 = r.M34
            M41 = r.M41 : M42 = r.M42 : M43 = r.M43 : M44 = r.M44
        End Sub

        ''' <summary>
        ''' Entry (i, j) is row i of a times column j of b; the product is not commutative, so a * b
        ''' and b * a generally differ.
        ''' </summary>
        Public Shared Operator *(a As Matrix3D, b As Matrix3D) As Matrix3D
            Return New Matrix3D(
                a.M11 * b.M11 + a.M12 * b.M21 + a.M13 * b.M31 + a.M14 * b.M41,
                a.M11 * b.M12 + a.M12 * b.M22 + a.M13 * b.M32 + a.M14 * b.M42,
                a.M11 * b.M13 + a.M12 * b.M23 + a.M13 * b.M33 + a.M14 * b.M43,
                a.M11 * b.M14 + a.M12 * b.M24 + a.M13 * b.M34 + a.M14 * b.M44,
                a.M21 * b.M11 + a.M22 * b.M21 + a.M23 * b.M31 + a.M24 * b.M41,
                a.M21 * b.M12 + a.M22 * b.M22 + a.M23 * b.M32 + a.M24 * b.M42,
                a.M21 * b.M13 + a.M22 * b.M23 + a.M23 * b.M33 + a.M24 * b.M43,
                a.M21 * b.M14 + a.M22 * b.M24 + a.M23 * b.M34 + a.M24 * b.M44,
                a.M31 * b.M11 + a.M32 * b.M21 + a.M33 * b.M31 + a.M34 * b.M41,
                a.M31 * b.M12 + a.M32 * b.M22 + a.M33 * b.M32 + a.M34 * b.M42,
                a.M31 * b.M13 + a.M32 * b.M23 + a.M33 * b.M33 + a.M34 * b.M43,
                a.M31 * b.M14 + a.M32 * b.M24 + a.M33 * b.M34 + a.M34 * b.M44,
                a.M41 * b.M11 + a.M42 * b.M21 + a.M43 * b.M31 + a.M44 * b.M41,
                a.M41 * b.M12 + a.M42 * b.M22 + a.M43 * b.M32 + a.M44 * b.M42,
                a.M41 * b.M13 + a.M42 * b.M23 + a.M43 * b.M33 + a.M44 * b.M43,
                a.M41 * b.M14 + a.M42 * b.M24 + a.M43 * b.M34 + a.M44 * b.M44)
        End Operator

        Public Shared Operator =(a As Matrix3D, b As Matrix3D) As Boolean
            ' Exact field comparison: 0.0 equals -0.0, while a matrix containing NaN is never
            ' equal even to itself.
            Return a.M11 = b.M11 AndAlso a.M12 = b.M12 AndAlso a.M13 = b.M13 AndAlso a.M14 = b.M14 AndAlso
                   a.M21 = b.M21 AndAlso a.M22 = b.M22 AndAlso a.M23 = b.M23 AndAlso a.M24 = b.M24 AndAlso
                   a.M31 = b.M31 AndAlso a.M32 = b.M32 AndAlso a.M33 = b.M33 AndAlso a.M34 = b.M34 AndAlso
                   a.M41 = b.M41 AndAlso a.M42 = b.M42 AndAlso a.M43 = b.M43 AndAlso a.M44 = b.M44
        End Operator

        Public Shared Operator <>(a As Matrix3D, b As Matrix3D) As Boolean
            Return Not (a = b)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Any boxed non-Matrix3D value, or Nothing, is unequal; otherwise this is the same
            ' field comparison as the = operator.
            Return TypeOf obj Is Matrix3D AndAlso Me = DirectCast(obj, Matrix3D)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Only the diagonal and translation entries feed the hash, so matrices that differ
            ' only elsewhere collide, yet equal matrices still always hash alike.
            Return M11.GetHashCode() Xor M22.GetHashCode() Xor M33.GetHashCode() Xor M44.GetHashCode() Xor
                   M41.GetHashCode() Xor M42.GetHashCode() Xor M43.GetHashCode()
        End Function

    End Structure

End Namespace
