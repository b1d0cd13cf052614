Imports ixdeMex.Framework.Core.Coordinates

Namespace Core.Calcs
Public Class Surveying

    ''' <summary>
    ''' Calculate a Side Shot
    ''' </summary>
    ''' <param name="startPos">Starting Position</param>
    ''' <param name="azimuth">Azimuth in Radians</param>
    ''' <param name="distance">Horizontal Distance in Feet</param>
    ''' <returns>The resulting position</returns>
    ''' <remarks></remarks>
    Public Shared Function SideShot(ByVal startPos As LocalPosition, azimuth As Double, distance As Double) As LocalPosition

        Dim Rad As Double = azimuth


        ' Azimuth counts clockwise from north, so cosine gives the northing offset and sine the
        ' easting. Example: azimuth π/2 with distance 100 gives dN ≈ 0 and dE = 100.
        Dim dN As Double = Math.Cos(Rad) * distance
        Dim dE As Double = Math.Sin(Rad) * distance

        Return New LocalPosition With {.Northing = startPos.Northing + dN, .Easting = startPos.Easting + dE}


    End Function

    ''' <summary>
    ''' Calculate a Side Shot
    ''' </summary>
    ''' <param name="azimuth">Azimuth in Radians</param>
    ''' <param name="verticalAngle">Vertical Angle in Radians</param>
    ''' <param name="slopeDistance">Slope Distance in Feet</param>
    ''' <returns>The offsets in northing, easting and elevation</returns>
    ''' <remarks></remarks>
    Public Shared Function SideShot(ByVal azimuth As Double, verticalAngle As Double, slopeDistance As Double) As LocalPosition

        ' verticalAngle is taken from the zenith, so sine gives horizontal distance and cosine the
        ' rise. At π/2 the shot is level and deltaEle is 0.
        Dim Rad As Double = verticalAngle

        'Calulate Horizontal Distance
        Dim HorizonalDistance = Math.Sin(Rad) * slopeDistance

        'Calculate mixed Azimuth
        Dim Rad2 As Double = azimuth
        Dim dN As Double = Math.Cos(Rad2) * HorizonalDistance
        Dim dE As Double = Math.Sin(Rad2) * HorizonalDistance

        'Calculate the Elevation
        Dim deltaEle As Double = Math.Cos(verticalAngle) * slopeDistance

        ' Offsets only. No start position is added in.
        Return New LocalPosition With {.Northing = dN, .Easting = dE, .Elevation = deltaEle}

    End Function

End Class
End Namespace
