Namespace Core.Coordinates
    ''' <summary>
    ''' GeoPosition represents a geodetic coordinate.  All geographic latitude information will be expressed in decimal degrees.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class GeoPosition
        ''' <summary>
        ''' Epoch for the coordinate.  In practice, this can be used as a reference for temporal epochs (like Loma Prieta Earthquake)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Epoch As DateTime

        ''' <summary>
        ''' Decimal degrees latitude, positive values referenced to the equatorial plane, negative values negative latitude
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Latitude As Double
        ''' <summary>
        ''' Decimal degrees longitude, positive values east of the reference meridian, negative values west of the reference meridian
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Longitude As Double

        ''' <summary>
        ''' Represents the height above the reference ellipsoid, in meters.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EllipHeight As Double

        ''' <summary>
        ''' Default constructor that builds something with all zeroes (latitude zero, longitude zero, height zero, epoch = Date.MinValue) 
        ''' </summary>
        ''' <remarks>Epoch in this case will be 1/1/0001 12:00:00 AM</remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Superceded by sexagesimal constructor
        ''' </summary>
        ''' <param name="Lat"></param>
        ''' <param name="Lon"></param>
        ''' <param name="EHgt"></param>
        ''' <param name="InterpretAsSexagesimal"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Lat As Double, ByVal Lon As Double, ByVal EHgt As Double, Optional ByVal InterpretAsSexagesimal As Boolean = False)
            If InterpretAsSexagesimal = False Then
                ' Values are stored as given. Latitude and longitude are neither range-checked nor
                ' normalised.
                Latitude = Lat
                Longitude = Lon
                EllipHeight = EHgt
            Else
                Throw New Exception("Not yet implemented")
            End If
        End Sub

        ''' <summary>
        ''' Superceded by sexagesimal constructor
        ''' </summary>
        ''' <param name="Epoch"></param>
        ''' <param name="Lat"></param>
        ''' <param name="Lon"></param>
        ''' <param name="EHgt"></param>
        ''' <param name="InterpretAsSexagesimal"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Epoch As DateTime, ByVal Lat As Double, ByVal Lon As Double, ByVal EHgt As Double, Optional ByVal InterpretAsSexagesimal As Boolean = False)
            If InterpretAsSexagesimal = False Then
                ' Me. is required because the Epoch parameter shadows the property. Without it the
                ' property would stay at Date.MinValue.
                Me.Epoch = Epoch
                Latitude = Lat
                Longitude = Lon
                EllipHeight = EHgt
            Else
                Throw New Exception("Not yet implemented")
            End If
        End Sub

        ''' <summary>
        ''' Signature for a caller-supplied geodetic-to-grid conversion. Returning GridPosition lets
        ''' it produce grids other than UTM.
        ''' </summary>
        Public Delegate Function CustomConversion(ByVal PositionToConvert As GeoPosition) As GridPosition


        ''' <summary>
        ''' Quick constructor to convert a UTM position to a Geodetic position.  It takes the same error term as UnProjectUTM
        ''' </summary>
        ''' <param name="UTMPosToConvert"></param>
        ''' <remarks></remarks>
        Sub New(ByVal UTMPosToConvert As UTMPosition)
            ' All four fields, including Epoch, are taken from UnProjectUTM's result. Any
            ' exception it raises passes straight out of this constructor.
            Dim RefVal As GeoPosition = Projections.UnProjectUTM(UTMPosToConvert)
            Me.Latitude = RefVal.Latitude
            Me.Longitude = RefVal.Longitude
            Me.EllipHeight = RefVal.EllipHeight
            Me.Epoch = RefVal.Epoch
        End Sub

        ''' <summary>
        ''' Converts from Geodetic notation to UTM system by calling ProjectUTM
        ''' </summary>
        ''' <param name="ForcedUTMZone">An optional argument to force a specific UTM zone for the conversion</param>
        ''' <returns>A UTMPosition, see ProjectUTM</returns>
        ''' <remarks></remarks>
        Public Function ToUTM(Optional ByVal ForcedUTMZone As Integer = 0) As UTMPosition
            ' The default of 0 is passed unchanged to ProjectUTM.
            Return Projections.ProjectUTM(Me, ForcedUTMZone)
        End Function

        Public Function ToECEF() As ECEFPosition
            ' Uses the GRS-80 constants in GeodeticConversions, not the inline e² of
            ' CalculateGeodeticSlopeDistance.
            Return GeodeticConversions.GeoPosToECEF(Me)
        End Function

        ''' <summary>
        ''' Compares all four fields, including Epoch, with exact Double equality, so values
        ''' differing in the last bit are unequal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            ' TypeOf also accepts subclasses. An AveragedGeoPosition therefore equals a plain
            ' GeoPosition with the same four fields, because the standard deviations are not
            ' compared.
            If TypeOf obj Is GeoPosition Then
                Dim CastPos As GeoPosition = DirectCast(obj, GeoPosition)
                If CastPos.Epoch = Me.Epoch And _
                    CastPos.Latitude = Me.Latitude And _
                    CastPos.Longitude = Me.Longitude And _
                    CastPos.EllipHeight = Me.EllipHeight Then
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
