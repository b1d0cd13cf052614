Namespace Core.Coordinates
    ''' <summary>
    ''' A class representing an ECEF coordinate.  Contrary to most common usage, ixdeMex represents all lengths in meters.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ECEFPosition


        ''' <summary>
        ''' X, Y and Z start at zero, which is the Earth's centre. GeodeticConversions.GeoPosToECEF
        ''' fills them in meters through an object initializer.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' X, positive values toward the prime meridian at the equator
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property X As Double

        ''' <summary>
        ''' Y, positive values east of prime meridian
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Y As Double

        ''' <summary>
        ''' Z, positive values north of equatorial plane, negative values south.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Z As Double


    End Class

End Namespace
