' An immutable perspective camera whose LookDirection both points at and reaches its target, so
' the vector's length is the viewing distance. GetViewMatrix and GetProjectionMatrix build the two
' transforms, and GetViewProjectionMatrix chains them view-first. Zoom, distance, pan and Modify
' never change the camera; each returns a new Camera3D or an offset vector. Equality and hashing
' cover all six fields.
Imports ixdeMex.Framework.Core.Utilities

Namespace Spatial
    Public Structure Camera3D
        Public ReadOnly Position As Point3D
        ''' <summary>
        ''' Its length matters as well as its direction: Target, zoom, distance change and pan step
        ''' size all scale with it.
        ''' </summary>
        Public ReadOnly LookDirection As Vector3D
        Public ReadOnly UpDirection As Vector3D
        ''' <summary>
        ''' In degrees, as the conversions to radians below show.
        ''' </summary>
        Public ReadOnly FieldOfView As Double
        Public ReadOnly NearPlaneDistance As Double
        Public ReadOnly FarPlaneDistance As Double

        Public Sub New(position As Point3D, lookDirection As Vector3D, upDirection As Vector3D, fieldOfView As Double, nearPlaneDistance As Double, farPlaneDistance As Double)
            Me.Position = position
            Me.LookDirection = lookDirection
            Me.UpDirection = upDirection
            Me.FieldOfView = fieldOfView
            Me.NearPlaneDistance = nearPlaneDistance
            Me.FarPlaneDistance = farPlaneDistance
        End Sub

        Public ReadOnly Property Target As Point3D
            Get
                Return Me.Position + Me.LookDirection
            End Get
        End Property

        Public Function GetViewProjectionMatrix(aspectRatio As Double) As Matrix3D
            Dim matrix As Matrix3D = Matrix3D.Identity
            ' View goes before projection, so points move into camera space and only then into
            ' clip space.
            matrix.Append(Me.GetViewMatrix())
            matrix.Append(Me.GetProjectionMatrix(aspectRatio))
            Return matrix
        End Function

        Public Function GetViewMatrix() As Matrix3D
            ' The camera's z axis points opposite the view direction. Right and up are rebuilt
            ' from it, so an UpDirection that isn't perpendicular still yields an orthonormal
            ' basis, provided it is not parallel to LookDirection.
            Dim vector As Vector3D = -(Me.LookDirection)
            vector = vector.Normalize()
            Dim right As Vector3D = Vector3D.CrossProduct(Me.UpDirection, vector)
            right = right.Normalize()
            Dim up As Vector3D = Vector3D.CrossProduct(vector, right)

            Dim eye As Vector3D = CType(Me.Position, Vector3D)

            ' The axes sit in columns, and the last row holds -dot(axis, eye) so that the eye maps
            ' to the origin.
            Return New Matrix3D(
                right.X, up.X, vector.X, 0,
                right.Y, up.Y, vector.Y, 0,
                right.Z, up.Z, vector.Z, 0,
                -Vector3D.DotProduct(right, eye), -Vector3D.DotProduct(up, eye), -Vector3D.DotProduct(vector, eye), 1)
        End Function

        Public Function GetProjectionMatrix(aspectRatio As Double) As Matrix3D
            ' f is cot(FOV/2): a 90-degree field of view gives tan(45°) = 1, so f = 1.
            Dim f As Double = 1 / Math.Tan(Math.PI * Me.FieldOfView / 360.0)
            Dim a As Double = f * aspectRatio
            ' For near 1 and far 100, b = 100 / -99 ≈ -1.0101. An infinite far plane uses the
            ' limit -1 instead of dividing by infinity.
            Dim b As Double = If(Double.IsPositiveInfinity(Me.FarPlaneDistance),
                -1.0,
                Me.FarPlaneDistance / (Me.NearPlaneDistance - Me.FarPlaneDistance))
            Dim c As Double = Me.NearPlaneDistance * b
            ' The -1 copies -z into w for the perspective divide. X is scaled by f and Y by
            ' f·aspectRatio.
            Return New Matrix3D(
                f, 0, 0, 0,
                0, a, 0, 0,
                0, 0, b, -1,
                0, 0, c, 0)
        End Function

        Public Function ZoomByChangingFieldOfView(delta As Double, Optional minimumFieldOfView As Double = Double.MinValue,
            Optional maximumFieldOfView As Double = Double.MaxValue) As Camera3D
            Dim fov As Double = Me.FieldOfView
            ' t is the half-width of the view at the target distance. It is held constant, so the
            ' framing at the target is kept while the camera moves. With |look| 10 and FOV 60, t =
            ' 10·tan 30° ≈ 5.77.
            Dim t As Double = Me.LookDirection.Length * Math.Tan(0.5 * fov / 180.0 * Math.PI)

            ' Delta is halved: 0.2 multiplies the FOV by 1.1, turning 60 into 66. The default
            ' bounds leave it unclamped.
            fov *= (1.0 + delta * 0.5)
            If fov < minimumFieldOfView Then
                fov = minimumFieldOfView
            End If
            If fov > maximumFieldOfView Then
                fov = maximumFieldOfView
            End If

            ' The new distance that keeps t: 5.77 / tan 33° ≈ 8.89 for the example above.
            Dim nd As Double = t / Math.Tan(0.5 * fov / 180.0 * Math.PI)
            Dim lookDirection As Vector3D = Me.LookDirection.Normalize()
            lookDirection *= nd
            ' The target comes from the original look vector, so it stays fixed while the position
            ' slides along the line of sight.
            Dim target As Point3D = Me.Position + Me.LookDirection
            Return New Camera3D(target - lookDirection, lookDirection, Me.UpDirection, fov, Me.NearPlaneDistance,
                Me.FarPlaneDistance)
        End Function

        Public Function ChangeCameraDistance(delta As Double, zoomAround As Point3D) As Camera3D
            Dim target As Point3D = Me.Position + Me.LookDirection

            Dim targetDiff As Vector3D = zoomAround - target

            ' Both position and target are scaled away from zoomAround by 1 + delta. With
            ' zoomAround at the origin, position (0,0,10), target (0,0,0) and delta 0.5, the
            ' position becomes (0,0,15) and the look vector (0,0,-15). Delta -1 collapses both
            ' onto zoomAround.
            Dim pos1Diff As Vector3D = (zoomAround - Me.Position) * (1 + delta)
            Dim target1Diff As Vector3D = targetDiff * (1 + delta)

            Dim target1 As Point3D = zoomAround - target1Diff
            Dim pos1 As Point3D = zoomAround - pos1Diff

            Dim lookDir1 As Vector3D = target1 - pos1

            Return New Camera3D(pos1, lookDir1, Me.UpDirection, Me.FieldOfView, Me.NearPlaneDistance,
                Me.FarPlaneDistance)
        End Function

        Public Function FindPanVector(dx As Double, dy As Double) As Vector3D
            ' The screen axes are taken from the current look and up. Right is negated for dx, so
            ' a positive dx moves the offset to the left.
            Dim right As Vector3D = Vector3D.CrossProduct(Me.LookDirection, Me.UpDirection)
            Dim up As Vector3D = Vector3D.CrossProduct(right, Me.LookDirection)

            right = right.Normalize()
            up = up.Normalize()

            ' Each input unit moves 0.001 of the viewing distance: |look| 10 and dx 100 move 1
            ' unit.
            Dim l As Double = Me.LookDirection.Length * 0.001
            Return (-right * l * dx) + (up * l * dy)
        End Function

        ''' <summary>
        ''' Replaces the pose but keeps the lens settings.
        ''' </summary>
        Public Function Modify(position As Point3D, lookDirection As Vector3D, upDirection As Vector3D) As Camera3D
            Return New Camera3D(position,
                lookDirection,
                upDirection,
                Me.FieldOfView,
                Me.NearPlaneDistance,
                Me.FarPlaneDistance)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing OrElse Not (TypeOf obj Is Camera3D) Then Return False
            Return Equals(Me, CType(obj, Camera3D))
        End Function

        Public Overloads Shared Function Equals(camera1 As Camera3D, camera2 As Camera3D) As Boolean
            If Not camera1.Position.Equals(camera2.Position) Then Return False
            If Not camera1.LookDirection.Equals(camera2.LookDirection) Then Return False
            If Not camera1.UpDirection.Equals(camera2.UpDirection) Then Return False
            ' Double.Equals is used here, so two NaN values count as equal and the comparison is
            ' exact, with no tolerance.
            If Not camera1.FieldOfView.Equals(camera2.FieldOfView) Then Return False
            If Not camera1.NearPlaneDistance.Equals(camera2.NearPlaneDistance) Then Return False
            If Not camera1.FarPlaneDistance.Equals(camera2.FarPlaneDistance) Then Return False
            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim hashCode As Long = Me.Position.GetHashCode()
            ' Masking to the low 32 bits before each multiply by 397 keeps the Long product well
            ' inside its range. The final value is narrowed by ToUncheckedInteger.
            hashCode = ((hashCode And &HFFFFFFFFL) * 397) Xor Me.LookDirection.GetHashCode()
            hashCode = ((hashCode And &HFFFFFFFFL) * 397) Xor Me.UpDirection.GetHashCode()
            hashCode = ((hashCode And &HFFFFFFFFL) * 397) Xor Me.FieldOfView.GetHashCode()
            hashCode = ((hashCode And &HFFFFFFFFL) * 397) Xor Me.NearPlaneDistance.GetHashCode()
            hashCode = ((hashCode And &HFFFFFFFFL) * 397) Xor Me.FarPlaneDistance.GetHashCode()
            Return hashCode.ToUncheckedInteger()
        End Function

        Public Shared Operator =(c1 As Camera3D, c2 As Camera3D) As Boolean
            Return Equals(c1, c2)
        End Operator

        Public Shared Operator <>(c1 As Camera3D, c2 As Camera3D) As Boolean
            Return Not (c1 = c2)
        End Operator
    End Structure
End Namespace
