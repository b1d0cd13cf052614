Namespace Spatial

    ''' <summary>
    ''' A vertex of a mesh: its position and its normal.
    ''' </summary>
    Public Structure ModelVertex3D

        Public Sub New(position As Point3D, normal As Vector3D)
            Me.Position = position
            Me.Normal = normal
        End Sub

        Public Position As Point3D
        Public Normal As Vector3D

    End Structure

End Namespace
