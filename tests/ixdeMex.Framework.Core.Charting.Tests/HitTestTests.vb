Imports ixdeMex.Framework.Core.Spatial
Imports Xunit

Public Class HitTestTests

    ''' <summary>
    ''' A box from 4 to 6 on X, centred on the X axis in Y and Z, so it lies ahead of the origin
    ''' along +X.
    ''' </summary>
    Private Shared ReadOnly Box As New BoundingBox3D(New Point3D(4, -1, -1), New Point3D(6, 1, 1))

    <Fact>
    Public Sub Ray_HitsABoxInFrontAndMissesOneBehindOrBeside()
        Assert.True(New Ray3D(New Point3D(0, 0, 0), New Vector3D(1, 0, 0)).Intersects(Box))
        ' Pointing along -X the ray moves away from the box, and starting at Y 2 it runs above the
        ' box's top at Y 1.
        Assert.False(New Ray3D(New Point3D(0, 0, 0), New Vector3D(-1, 0, 0)).Intersects(Box))
        Assert.False(New Ray3D(New Point3D(0, 2, 0), New Vector3D(1, 0, 0)).Intersects(Box))
        ' Diagonal ray through the box's corner region.
        Assert.True(New Ray3D(New Point3D(0, 0, 0), New Vector3D(5, 0.5, 0.5)).Intersects(Box))
    End Sub

    <Fact>
    Public Sub RayIntersectsBox_GivesTheEntryDistance()
        Dim distance As Double
        ' The face at X 4 is reached after two lengths of the (2, 0, 0) direction, which is the
        ' 2.0 the call reports.
        Dim ray As New Ray3D(New Point3D(0, 0, 0), New Vector3D(2, 0, 0))

        Assert.True(Collision3D.RayIntersectsBox(ray, Box, distance))
        Assert.Equal(2.0, distance)
    End Sub

    <Fact>
    Public Sub FromPoints_SpansThePoints()
        ' Minimum and maximum are taken per axis across different points: X from -3 and 1, Y from
        ' 0 and 5, Z from -2 and 4.
        Dim box = BoundingBox3D.FromPoints({New Point3D(1, 5, -2), New Point3D(-3, 2, 4), New Point3D(0, 0, 0)})

        Assert.Equal(New Point3D(-3, 0, -2), box.Minimum)
        Assert.Equal(New Point3D(1, 5, 4), box.Maximum)
    End Sub

    <Fact>
    Public Sub Transform_RotatedBoxSpansAllItsCorners()
        ' Used with row vectors, this matrix sends (x, y, z) to (-y, x, z), so the box 0..2 by
        ' 0..1 spans X -1..0 and Y 0..2 after the turn.
        Dim quarterTurnAboutZ As New Matrix3D(0, 1, 0, 0, -1, 0, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1)
        Dim box = New BoundingBox3D(New Point3D(0, 0, 0), New Point3D(2, 1, 1)).Transform(quarterTurnAboutZ)

        Assert.Equal(New Point3D(-1, 0, 0), box.Minimum)
        Assert.Equal(New Point3D(0, 2, 1), box.Maximum)
    End Sub

    <Fact>
    Public Sub Model_IsTestedAgainstItsWorldBounds()
        ' The last row translates by 10 on X, which moves the local box -1..1 to 9..11 in the
        ' world.
        Dim model As New Model3D() With {.World = New Matrix3D(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 10, 0, 0, 1)}
        model.Bounds = New BoundingBox3D(New Point3D(-1, -1, -1), New Point3D(1, 1, 1))

        Assert.Equal(New Point3D(9, -1, -1), model.WorldBounds.Minimum)
        ' This ray would pass through the local box at X 0 but misses the world box, showing that
        ' the hit test uses WorldBounds.
        Dim missesTheModel As New Ray3D(New Point3D(0, 0, -5), New Vector3D(0, 0, 1))
        Assert.False(model.HitTest(missesTheModel, New List(Of HitTestResult3D)))
    End Sub

End Class
