' Moves plane coordinates between a grid system and a local system using one
' GridConversionParameters instance. GridToLocal rotates the point about the transformation origin
' by turning its offset into a distance and an azimuth. It then scales that offset about the same
' origin and adds the north and east translations. The elevation gains a translation and a tilt
' from two in-plane slopes, and the sum is then scaled. LocalToGrid negates or inverts each
' parameter and runs the steps in reverse order, so one parameter object serves both directions.
Imports System.Math

Namespace Core.Coordinates
    Public Class GridConversions

        ''' <summary>
        ''' Takes a grid position, and converts it to a local position using the given transformation parameters.
        ''' </summary>
        ''' <param name="InputPosition"></param>
        ''' <param name="TransformationParameters"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GridToLocal(ByVal InputPosition As GridPosition, ByVal TransformationParameters As GridConversionParameters) As LocalPosition

            Dim RotationOrigN As Double = TransformationParameters.TransformationOriginNorthing
            Dim RotationOrigE As Double = TransformationParameters.TransformationOriginEasting
            Dim Rotation As Double = TransformationParameters.Rotation
            Dim TranslationE As Double = TransformationParameters.EastTranslation
            Dim TranslationN As Double = TransformationParameters.NorthTranslation
            Dim Scale As Double = TransformationParameters.ScaleFactor
            Dim ElevationScale As Double = TransformationParameters.ElevationScale
            Dim ElevationTranslation As Double = TransformationParameters.ElevationTranslation
            Dim SlopedPlaneOriginN As Double = TransformationParameters.SlopedPlaneNorthOrigin
            Dim SlopedPlaneOriginE As Double = TransformationParameters.SlopedPlaneEastOrigin
            Dim NSIP As Double = TransformationParameters.NorthSlopeInPlane
            Dim EMD As Double = TransformationParameters.EastSlopeInPlane

            Dim PointOnProjection_E As Double = InputPosition.Easting
            Dim PointOnProjection_N As Double = InputPosition.Northing
            Dim PointOnProjection_H As Double = InputPosition.Elevation

            Dim DeltaN As Double = PointOnProjection_N - RotationOrigN
            Dim DeltaE As Double = PointOnProjection_E - RotationOrigE

            ' The offset from the rotation origin is held in polar form: DN is its length and DA
            ' its azimuth in radians. The Cos and Sin rebuild below treat DA as running from north
            ' toward east.
            Dim DN As Double = Sqrt((DeltaN ^ 2) + (DeltaE ^ 2))
            Dim DA As Double = Calcs.Angles.CalculateAzimuth(DeltaN, DeltaE)
            ' Worked example: origin (1000,1000), point N 1100 E 1000, Rotation π/2, and DA 0 for
            ' a due-north offset. DA becomes π/2, so the point moves to N 1000, E 1100.
            DA += Rotation

            ' These two loops bring DA into the range 0 to 2π, however many turns away it starts.
            ' A value of exactly 2π is left as it is.
            Do While DA < 0
                DA += 2 * PI
            Loop

            Do While DA > 2 * PI
                DA -= 2 * PI
            Loop

            Dim ScaleReference As Double = Cos(DA) * DN
            Dim ScaleReference_E As Double = Sin(DA) * DN
            Dim ScaleReference_N As Double = ScaleReference + RotationOrigN
            Dim ScaleReference_E_E As Double = ScaleReference_E + RotationOrigE

            ' Adding and then subtracting the origin cancels out, so the result is the origin plus
            ' the rotated offset times Scale. For example, a 100 m offset with Scale 1.0002 lands
            ' 100.02 m from the origin.
            Dim ScaledPoint_N As Double = ((ScaleReference_N - RotationOrigN) * Scale) + RotationOrigN
            Dim ScaledPoint_E As Double = ((ScaleReference_E_E - RotationOrigE) * Scale) + RotationOrigE

            Dim RotatedAndScaledPoint_N As Double = ScaledPoint_N + TranslationN
            Dim RotatedAndScaledPoint_E As Double = ScaledPoint_E + TranslationE

            ' Each slope is divided by 1,000,000 and multiplied by the point's metre offset from
            ' the sloped-plane origin, and ElevationScale is applied last. Example: H 10, NSIP 50
            ' and 2000 m north of the plane origin, with the other terms zero, gives 10 + 0.1 =
            ' 10.1.
            Dim ConvertedLocalElevation As Double = ((PointOnProjection_H + ElevationTranslation + ((RotatedAndScaledPoint_N - SlopedPlaneOriginN) * (NSIP / 1000000)) + ((RotatedAndScaledPoint_E - SlopedPlaneOriginE) * (EMD / 1000000))) * ElevationScale)

            Dim ReturnValue As New LocalPosition()
            ReturnValue.Epoch = InputPosition.Epoch
            ReturnValue.Northing = RotatedAndScaledPoint_N
            ReturnValue.Easting = RotatedAndScaledPoint_E
            ReturnValue.Elevation = ConvertedLocalElevation
            Return ReturnValue
        End Function


        ''' <summary>
        ''' Takes a local position, and converts it back to a grid position using the inverse of the given transformation parameters.
        ''' </summary>
        ''' <param name="InputPosition"></param>
        ''' <param name="TransformationParameters"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function LocalToGrid(ByVal InputPosition As LocalPosition, ByVal TransformationParameters As GridConversionParameters) As GridPosition

            Dim RotationOrigN As Double = TransformationParameters.TransformationOriginNorthing
            Dim RotationOrigE As Double = TransformationParameters.TransformationOriginEasting
            ' Negating the rotation, translations and slopes, and using the reciprocal of the
            ' scale, lets the forward steps undo themselves in reverse order.
            Dim Rotation As Double = TransformationParameters.Rotation * (-1)
            Dim TranslationE As Double = TransformationParameters.EastTranslation * (-1)
            Dim TranslationN As Double = TransformationParameters.NorthTranslation * (-1)
            ' A ScaleFactor of zero does not raise an error here. Dividing a Double by zero gives
            ' an infinite Scale.
            Dim Scale As Double = 1.0# / TransformationParameters.ScaleFactor
            Dim ElevationScale As Double = TransformationParameters.ElevationScale
            Dim ElevationTranslation As Double = TransformationParameters.ElevationTranslation * (-1)
            Dim SlopedPlaneOriginN As Double = TransformationParameters.SlopedPlaneNorthOrigin
            Dim SlopedPlaneOriginE As Double = TransformationParameters.SlopedPlaneEastOrigin
            Dim NSIP As Double = TransformationParameters.NorthSlopeInPlane * (-1)
            Dim EMD As Double = TransformationParameters.EastSlopeInPlane * (-1)


            Dim PointOnProjection_E As Double = InputPosition.Easting
            Dim PointOnProjection_N As Double = InputPosition.Northing
            ' The forward tilt was computed at the final local northing and easting, which are
            ' these input values, so the tilt can be removed before the plan-position steps.
            ' Dividing by ElevationScale undoes the final multiplication.
            Dim PointOnProjection_H As Double = ((InputPosition.Elevation / ElevationScale) + ElevationTranslation + ((PointOnProjection_N - SlopedPlaneOriginN) * (NSIP / 1000000)) + ((PointOnProjection_E - SlopedPlaneOriginE) * (EMD / 1000000)))

            ' Translation is removed first, then scale, then rotation, which is the reverse of the
            ' order GridToLocal uses.
            Dim RotatedAndScaledPoint_E As Double = PointOnProjection_E + TranslationE
            Dim RotatedAndScaledPoint_N As Double = PointOnProjection_N + TranslationN

            Dim ScaledPoint_E As Double = ((RotatedAndScaledPoint_E - RotationOrigE) * Scale) + RotationOrigE
            Dim ScaledPoint_N As Double = ((RotatedAndScaledPoint_N - RotationOrigN) * Scale) + RotationOrigN

            Dim AzimuthComponent_1 As Double = ScaledPoint_N - RotationOrigN
            Dim AzimuthComponent_2 As Double = ScaledPoint_E - RotationOrigE

            Dim DN As Double = Sqrt((AzimuthComponent_1 ^ 2) + (AzimuthComponent_2 ^ 2))
            Dim DA As Double = Calcs.Angles.CalculateAzimuth(AzimuthComponent_1, AzimuthComponent_2)
            DA = DA + Rotation

            Do While DA < 0
                DA += 2 * PI
            Loop

            Do While DA > 2 * PI
                DA -= 2 * PI
            Loop

            ' As in GridToLocal, the rotated polar offset is turned back into northing and easting
            ' around the rotation origin. No scaling is applied after this point.
            Dim ScaleReference As Double = Cos(DA) * DN
            Dim ScaleReference_E As Double = Sin(DA) * DN
            Dim ScaleReference_N As Double = ScaleReference + RotationOrigN
            Dim ScaleReference_E_E As Double = ScaleReference_E + RotationOrigE

            Dim ReturnValue As New GridPosition
            ReturnValue.Epoch = InputPosition.Epoch
            ReturnValue.Northing = ScaleReference_N
            ReturnValue.Easting = ScaleReference_E_E
            ReturnValue.Elevation = PointOnProjection_H
            Return ReturnValue
        End Function

    End Class

End Namespace
