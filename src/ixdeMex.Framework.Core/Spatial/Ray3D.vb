Namespace Spatial

    ''' <summary>
    ''' A half line from Origin along Direction, used for hit testing.
    ''' </summary>
    Public Structure Ray3D

        Public Sub New(origin As Point3D, direction As Vector3D)
            _Origin = origin
            _Direction = direction
        End Sub

        Public ReadOnly Property Origin As Point3D
        Public ReadOnly Property Direction As Vector3D

        ''' <summary>
        ''' True when the ray passes through the box.
        ''' </summary>
        Public Function Intersects(box As BoundingBox3D) As Boolean
            Dim ray = Me
            Dim distance As Double
            Return Collision3D.RayIntersectsBox(ray, box, distance)
        End Function

    End Structure

End Namespace
