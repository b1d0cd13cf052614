Namespace Core.Coordinates
    ''' <summary>
    ''' UTMPosition represents a grid coordinate on a Universal Transverse Mercator projection.  UTM coordinates are the basis of certain common measurement systems.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class UTMPosition
        Inherits GridPosition


        ''' <summary>
        ''' If an explicit measurement system is requested, indicate which 6-degree wide zone should be used.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property GridZone As Integer

        ''' <summary>
        ''' If an explicit measurement system is requested, indicate whether the hemisphere of interest is north or south of Earth's equator.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Hemisphere As UTMHemisphere
    End Class

End Namespace
