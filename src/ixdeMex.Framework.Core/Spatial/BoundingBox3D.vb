' An axis-aligned box held as its two opposite corners. FromPoints builds one from any set of
' points, and Center averages the corners. Transform moves all eight corners through a matrix and
' passes them back to FromPoints, so the result is again axis-aligned. Because of that, a rotated
' box usually comes back larger than the original.
Namespace Spatial
    Public Structure BoundingBox3D
        Public Sub New(minimum As Point3D, maximum As Point3D)
            Me._Minimum = minimum
            Me._Maximum = maximum
        End Sub

        Private _Minimum As Point3D

        Public ReadOnly Property Minimum As Point3D
            Get
                Return Me._Minimum
            End Get
        End Property

        Private _Maximum As Point3D

        Public ReadOnly Property Maximum As Point3D
            Get
                Return Me._Maximum
            End Get
        End Property

        Public ReadOnly Property Center As Point3D
            Get
                ' The midpoint of the corners: Minimum (0,0,0) and Maximum (2,4,6) give (1,2,3).
                Return 0.5 * (Minimum + Maximum)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                ' Only checks that the corners differ, so a box collapsed to a single point counts
                ' as invalid.
                Return Minimum <> Maximum
            End Get
        End Property

        Public Function Transform(ByRef matrix As Matrix3D) As BoundingBox3D
            ' Identity leaves the corners unchanged, so skip the eight corner transforms.
            If matrix.IsIdentity Then Return Me

            ' All eight corners, so a rotated or mirrored box still spans its real bounds.
            Return FromPoints({
                Minimum.TransformCoordinate(matrix),
                New Point3D(Maximum.X, Minimum.Y, Minimum.Z).TransformCoordinate(matrix),
                New Point3D(Minimum.X, Maximum.Y, Minimum.Z).TransformCoordinate(matrix),
                New Point3D(Minimum.X, Minimum.Y, Maximum.Z).TransformCoordinate(matrix),
                New Point3D(Maximum.X, Maximum.Y, Minimum.Z).TransformCoordinate(matrix),
                New Point3D(Maximum.X, Minimum.Y, Maximum.Z).TransformCoordinate(matrix),
                New Point3D(Minimum.X, Maximum.Y, Maximum.Z).TransformCoordinate(matrix),
                Maximum.TransformCoordinate(matrix)})
        End Function

        Public Shared Function FromPoints(points As IEnumerable(Of Point3D)) As BoundingBox3D
            If points Is Nothing Then Throw New ArgumentNullException(NameOf(points))

            ' Seeded with opposite extremes so the first point replaces both. With no points the
            ' result keeps these seeds, giving Minimum = MaxValue and Maximum = MinValue.
            Dim minVec As Point3D = Point3D.MaxValue
            Dim maxVec As Point3D = Point3D.MinValue

            For Each p As Point3D In points
                ' The running per-axis extremes: points (1,5,0) and (3,2,4) give minimum (1,2,0)
                ' and maximum (3,5,4).
                Point3D.Min(minVec, p, minVec)
                Point3D.Max(maxVec, p, maxVec)
            Next

            Return New BoundingBox3D(minVec, maxVec)
        End Function
    End Structure
End Namespace
