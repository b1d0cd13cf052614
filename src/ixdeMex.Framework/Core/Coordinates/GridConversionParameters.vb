Namespace Core.Coordinates
    ''' <summary>
    ''' GridConversions.GridToLocal reads these values. LocalToGrid inverts them field by field:
    ''' translations, rotation and slopes are negated, and the scale is inverted.
    ''' </summary>
    Public Class GridConversionParameters

        ''' <summary>
        ''' Unresolved translation.  Differs from translation vector below because translation vector must be a vector sum of the origins (in local coord system) + the northing and easting offset
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TransformationOriginNorthing As Double
        ''' <summary>
        ''' Unresolved translation.  Differs from translation vector below because translation vector must be a vector sum of the origins (in local coord system) + the northing and easting offset
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TransformationOriginEasting As Double

        ''' <summary>
        ''' Grid-north to rotate plan view of system about reference point(transformation origin).  Essentially called azimuth to grid north.  Sign same as used to calculate local azimuth from 3D vector.  Clockwise positive, meters, radians
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Rotation As Double
        ''' <summary>
        ''' Application of a unity scale at both origins, area at target scale is equivalent to area on reference ellipsoid.  Must be applied after offset to origin.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ScaleFactor As Double = 1.0#
        ''' <summary>
        ''' In GridToLocal the translations are added after rotation and scaling, so they are in
        ''' local-grid meters.
        ''' </summary>
        Public Property NorthTranslation As Double
        Public Property EastTranslation As Double
        Public Property ElevationTranslation As Double
        ''' <summary>
        ''' In GridToLocal this multiplies the whole elevation sum, and in LocalToGrid it divides. A
        ''' value of zero makes LocalToGrid divide by zero.
        ''' </summary>
        Public Property ElevationScale As Double = 1.0#
        ''' <summary>
        ''' The slope values are divided by 1,000,000 and multiplied by the offset in meters from
        ''' these origins. The offset is measured in local coordinates. For example, 50 at 2000 m
        ''' north adds 0.1 to the elevation.
        ''' </summary>
        Public Property SlopedPlaneNorthOrigin As Double
        Public Property SlopedPlaneEastOrigin As Double
        'North slope within plane to east, Degrees per kilometer, Positive slope center line 505 meters mid-point distance NSIP
        Public Property NorthSlopeInPlane As Double
        'East slope within plane, degrees per kilometer, positive slope along east line EMD
        Public Property EastSlopeInPlane As Double

    End Class


End Namespace
