' A data holder for one ray hit: its distance, model, point, surface normal, triangle indices, a
' validity flag and a free Tag.
Namespace Spatial
Public Class HitTestResult3D

    Public Property Distance As Double

    Public Property ModelHit As Model3D


    Public Property PointHit As Point3D


    Public Property NormalAtHit As Vector3D


    Public Property IsValid As Boolean


    Public Property Tag As Object


    Public Property TriangleIndices As Tuple(Of Integer, Integer, Integer)
End Class
End Namespace
