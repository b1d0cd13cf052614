Namespace Core.Coordinates

    ''' <summary>
    ''' A class that represents a position in a plane-XY context.  Required to step away from older mentality of 'there are only 3 things:  Geodetic, UTM, or some magic in-between (SPCS)'.  NEZ was NEVER robust enough to describe more esoteric custom conversions
    ''' </summary>
    ''' <remarks></remarks>
    Public Class GridPosition

        ''' <summary>
        ''' Epoch for the coordinate.  In practice, this can be used as a reference for temporal epochs (like Loma Prieta Earthquake)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Epoch As DateTime

        ''' <summary>
        ''' Distance, in meters, North of an assumed grid origin
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Northing As Double
        ''' <summary>
        ''' Distance, in meters, East of an assumed grid origin
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Easting As Double


        ''' <summary>
        ''' Elevation, in meters, above (+) or below (-) the assumed vertical datum
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Elevation As Double
        ''' <summary>
        ''' Only the constructors with parameters set this. It defaults to ElevationType.Unknown
        ''' there.
        ''' </summary>
        Public Property ElevationType As ElevationType

        ''' <summary>
        ''' Default constructor that builds something with all zeroes (northing zero, easting zero, height zero, epoch = Date.MinValue) 
        ''' </summary>
        ''' <remarks>Epoch in this case will be 1/1/0001 12:00:00 AM</remarks>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Generic constructor.
        ''' </summary>
        ''' <param name="NewNorthing">Northing, in meters, of the new grid object</param>
        ''' <param name="NewEasting">Easting, in meters, of the new grid object</param>
        ''' <param name="NewElevation">Elevation or ellipsoidal height of the new grid position object</param>
        ''' <param name="NewElevType">The type of coordinate that elevation represents, default is ElevationType.Unknown</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal NewNorthing As Double, ByVal NewEasting As Double, ByVal NewElevation As Double, Optional ByVal NewElevType As ElevationType = Framework.ElevationType.Unknown)
            ' This overload leaves Epoch at Date.MinValue.
            Northing = NewNorthing
            Easting = NewEasting
            Elevation = NewElevation
            ElevationType = NewElevType
        End Sub


        ''' <summary>
        ''' Generic constructor.
        ''' </summary>
        ''' <param name="NewEpoch">DateTime of the new grid object</param>
        ''' <param name="NewNorthing">Northing, in meters, of the new grid object</param>
        ''' <param name="NewEasting">Easting, in meters, of the new grid object</param>
        ''' <param name="NewElevation">Elevation or ellipsoidal height of the new grid position object</param>
        ''' <param name="NewElevType">The type of coordinate that elevation represents, default is ElevationType.Unknown</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal NewEpoch As DateTime, ByVal NewNorthing As Double, ByVal NewEasting As Double, ByVal NewElevation As Double, Optional ByVal NewElevType As ElevationType = Framework.ElevationType.Unknown)
            Epoch = NewEpoch
            Northing = NewNorthing
            Easting = NewEasting
            Elevation = NewElevation
            ElevationType = NewElevType
        End Sub

        ''' <summary>
        ''' Copies the values unchanged, with no transformation, unlike GridConversions.GridToLocal.
        ''' ElevationType is not carried over.
        ''' </summary>
        Public Function ConvertToLocalPosition() As LocalPosition
            Return New LocalPosition() With {.Epoch = Epoch, .Northing = Northing, .Easting = Easting, .Elevation = Elevation}
        End Function

        ''' <summary>
        ''' Exact Double comparison of Northing, Easting and Elevation only. Epoch and ElevationType
        ''' are ignored, unlike GeoPosition.Equals.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            ' TypeOf accepts subclasses, so a UTMPosition equals any GridPosition with the same
            ' three values. GridZone and Hemisphere are not compared.
            If TypeOf obj Is GridPosition Then
                Dim CastPos As GridPosition = DirectCast(obj, GridPosition)
                If CastPos.Northing = Me.Northing And _
                    CastPos.Easting = Me.Easting And _
                    CastPos.Elevation = Me.Elevation Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

    End Class

End Namespace
