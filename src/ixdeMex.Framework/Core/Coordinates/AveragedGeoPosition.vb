Namespace Core.Coordinates
    ''' <summary>
    ''' This object represents the results of taking an average of several coordinates.  This object is returned by cPE's NGSAV function, and is used in reports.  Returning a object of this type instead of just a GeoPosition makes for a cleaner, self-describing API.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AveragedGeoPosition
        Inherits GeoPosition

        ''' <summary>
        ''' Neither constructor sets these three standard deviations, so they stay zero until the
        ''' caller assigns them.
        ''' </summary>
        Public Property StDev_Latitude As Double
        Public Property StDev_Longitude As Double
        Public Property StDev_Height As Double

        ''' <summary>
        ''' Default constructor that builds something with all zeroes (latitude zero, longitude zero, height zero, epoch = Date.MinValue) 
        ''' </summary>
        ''' <remarks>Epoch in this case will be 1/1/0001 12:00:00 AM</remarks>
        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Generic constructor.  
        ''' </summary>
        ''' <param name="InputPosition">Normal Geoposition obect to convert</param>
        ''' <remarks></remarks>
        Sub New(ByVal InputPosition As GeoPosition)
            ' Copies only the four GeoPosition fields from the input. The new object keeps no link
            ' to it, and later changes to the input do not show here.
            MyBase.New()
            Epoch = InputPosition.Epoch
            Latitude = InputPosition.Latitude
            Longitude = InputPosition.Longitude
            EllipHeight = InputPosition.EllipHeight
        End Sub
    End Class

End Namespace
