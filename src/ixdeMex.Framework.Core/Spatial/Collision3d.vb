' A slab test between a ray and an axis-aligned box. Each axis in turn narrows the interval from
' distance (entry) to tmin (exit). An axis the ray runs parallel to instead requires the origin to
' lie within that slab. Entry starts at 0, so only hits ahead of the origin count. On any miss,
' distance is reset to 0.
Imports ixdeMex.Framework.Core.Utilities

Namespace Spatial
    Public NotInheritable Class Collision3D
        ''' <summary>
        ''' Only shared members, so instances are blocked.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function RayIntersectsBox(ByRef ray As Ray3D, ByRef box As BoundingBox3D, ByRef distance As Double) As Boolean
            distance = 0.0
            ' Despite its name, tmin tracks the nearest exit. Distance, starting at 0, tracks the
            ' farthest entry.
            Dim tmin As Double = Double.MaxValue

            ' A ray parallel to this axis never crosses its planes, so it can only hit when the
            ' origin already lies between them.
            If MathHelper.IsZero(ray.Direction.X) Then
                If ray.Origin.X < box.Minimum.X OrElse ray.Origin.X > box.Maximum.X Then
                    distance = 0.0
                    Return False
                End If
            Else
                ' For origin x 0, direction x 2 and box x from 4 to 6: tx1 = 2 and tx2 = 3. The
                ' values are multiples of Direction, not world lengths, unless Direction has unit
                ' length.
                Dim one_d As Double = 1.0 / ray.Direction.X
                Dim tx1 As Double = (box.Minimum.X - ray.Origin.X) * one_d
                Dim tx2 As Double = (box.Maximum.X - ray.Origin.X) * one_d

                ' A negative direction reaches the max plane first, so the two values are swapped
                ' to keep entry before exit.
                If tx1 > tx2 Then
                    Dim tmp As Double = tx1
                    tx1 = tx2
                    tx2 = tmp
                End If

                distance = Math.Max(tx1, distance)
                tmin = Math.Min(tx2, tmin)

                ' Entry past exit means the per-axis intervals don't overlap, so the ray misses.
                ' This also covers a box wholly behind the origin, where exit < 0 = entry.
                If distance > tmin Then
                    distance = 0.0
                    Return False
                End If
            End If

            If MathHelper.IsZero(ray.Direction.Y) Then
                If ray.Origin.Y < box.Minimum.Y OrElse ray.Origin.Y > box.Maximum.Y Then
                    distance = 0.0
                    Return False
                End If
            Else
                Dim one_d As Double = 1.0 / ray.Direction.Y
                Dim ty1 As Double = (box.Minimum.Y - ray.Origin.Y) * one_d
                Dim ty2 As Double = (box.Maximum.Y - ray.Origin.Y) * one_d

                If ty1 > ty2 Then
                    Dim tmp As Double = ty1
                    ty1 = ty2
                    ty2 = tmp
                End If

                distance = Math.Max(ty1, distance)
                tmin = Math.Min(ty2, tmin)

                If distance > tmin Then
                    distance = 0.0
                    Return False
                End If
            End If

            If MathHelper.IsZero(ray.Direction.Z) Then
                If ray.Origin.Z < box.Minimum.Z OrElse ray.Origin.Z > box.Maximum.Z Then
                    distance = 0.0
                    Return False
                End If
            Else
                Dim one_d As Double = 1.0 / ray.Direction.Z
                Dim tz1 As Double = (box.Minimum.Z - ray.Origin.Z) * one_d
                Dim tz2 As Double = (box.Maximum.Z - ray.Origin.Z) * one_d

                If tz1 > tz2 Then
                    Dim tmp As Double = tz1
                    tz1 = tz2
                    tz2 = tmp
                End If

                distance = Math.Max(tz1, distance)
                tmin = Math.Min(tz2, tmin)

                If distance > tmin Then
                    distance = 0.0
                    Return False
                End If
            End If

            ' Distance is the entry parameter, or 0 when the origin is inside the box.
            Return True
        End Function
    End Class
End Namespace
