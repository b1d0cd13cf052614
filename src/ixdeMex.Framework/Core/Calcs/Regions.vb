Namespace Core.Calcs
Public Class Regions
    ''' <summary>
    ''' Even-odd ray test that treats Longitude as X and Latitude as Y in a flat plane. An empty
    ''' testRegion throws on testRegion(0).
    ''' </summary>
    Public Shared Function PointIsInsideRegion(testPoint As ixdeMex.Framework.Core.Coordinates.GeoPosition, testRegion As List(Of ixdeMex.Framework.Core.Coordinates.GeoPosition)) As Boolean

        ' So I'll just draw a line from the Point to some point outside the region and 
        ' count the intersections of this line with fences. If the number of 
        ' intersections is even, this means the point is outside; if the number of
        ' intersections is odd, the point is inside.

        'we need to "close" the polygon if its not already closed
        If testRegion(0).Latitude <> testRegion(testRegion.Count - 1).Latitude OrElse
             testRegion(0).Longitude <> testRegion(testRegion.Count - 1).Longitude Then

            ' This appends to the caller's list, so the list stays closed after the call returns.
            testRegion.Add(testRegion(0))

        End If

        Dim IntersectionCount As Integer = 0

        For lineIndex As Integer = 0 To testRegion.Count - 2

            Dim p1 As ixdeMex.Framework.Core.Coordinates.GeoPosition = testRegion(lineIndex + 0)
            Dim p2 As ixdeMex.Framework.Core.Coordinates.GeoPosition = testRegion(lineIndex + 1)
            Dim p3 As ixdeMex.Framework.Core.Coordinates.GeoPosition = testPoint

            Dim p4 As New ixdeMex.Framework.Core.Coordinates.GeoPosition
            With p4

                ' The ray runs east from testPoint to one unit past the region's largest
                ' longitude, so its far end is always outside the region.
                .Longitude = testRegion.Max(Function(x) x.Longitude + 1)
                .Latitude = testPoint.Latitude

            End With

            If IsIntersect(p1, p2, p3, p4) Then

                IntersectionCount = IntersectionCount + 1

            End If

        Next

        ' IntersectionCount Mod 2 converts to Boolean, where 1 is True and 0 is False. Example:
        ' for square (0,0),(0,2),(2,2),(2,0) and point (1,1), the ray crosses only the edge at x =
        ' 2, so the count is 1 and the point is inside.
        PointIsInsideRegion = False

        'If the number of intersection if odd, the point is in the resgion
        If IntersectionCount Mod 2 Then

            PointIsInsideRegion = True

        End If

    End Function

    Private Shared Function CCW(p1 As ixdeMex.Framework.Core.Coordinates.GeoPosition, p2 As ixdeMex.Framework.Core.Coordinates.GeoPosition, p3 As ixdeMex.Framework.Core.Coordinates.GeoPosition) As Boolean

        Dim p1Y As Double = p1.Latitude
        Dim p1X As Double = p1.Longitude

        Dim p2Y As Double = p2.Latitude
        Dim p2X As Double = p2.Longitude

        Dim p3Y As Double = p3.Latitude
        Dim p3X As Double = p3.Longitude

        ' Sign of the cross product of p1→p3 and p1→p2. Collinear points give False, so a vertex
        ' lying exactly on the ray counts as being on one fixed side.
        Return (p3X - p1X) * (p2Y - p1Y) > (p2X - p1X) * (p3Y - p1Y)

    End Function

    Private Shared Function IsIntersect(p1 As ixdeMex.Framework.Core.Coordinates.GeoPosition,
                                 p2 As ixdeMex.Framework.Core.Coordinates.GeoPosition,
                                 p3 As ixdeMex.Framework.Core.Coordinates.GeoPosition,
                                 p4 As ixdeMex.Framework.Core.Coordinates.GeoPosition) As Boolean

        ' True when each segment's endpoints lie on opposite sides of the other segment.
        Return (CCW(p1, p3, p4) <> CCW(p2, p3, p4)) AndAlso (CCW(p1, p2, p3) <> CCW(p1, p2, p4))

    End Function
    ''' <summary>
    ''' Same even-odd test as PointIsInsideRegion, with Easting as X and Northing as Y. It also
    ''' closes the caller's list in place.
    ''' </summary>
    Public Shared Function LocalPointIsInsideRegion(testPoint As ixdeMex.Framework.Core.Coordinates.LocalPosition, testRegion As List(Of ixdeMex.Framework.Core.Coordinates.LocalPosition)) As Boolean

        ' So I'll just draw a line from the Point to some point outside the region and 
        ' count the intersections of this line with fences. If the number of 
        ' intersections is even, this means the point is outside; if the number of
        ' intersections is odd, the point is inside.

        'we need to "close" the polygon if its not already closed
        If testRegion(0).Northing <> testRegion(testRegion.Count - 1).Northing OrElse
             testRegion(0).Easting <> testRegion(testRegion.Count - 1).Easting Then

            testRegion.Add(testRegion(0))

        End If

        Dim IntersectionCount As Integer = 0

        For lineIndex As Integer = 0 To testRegion.Count - 2

            Dim p1 As ixdeMex.Framework.Core.Coordinates.LocalPosition = testRegion(lineIndex + 0)
            Dim p2 As ixdeMex.Framework.Core.Coordinates.LocalPosition = testRegion(lineIndex + 1)
            Dim p3 As ixdeMex.Framework.Core.Coordinates.LocalPosition = testPoint

            Dim p4 As New ixdeMex.Framework.Core.Coordinates.LocalPosition
            With p4

                .Easting = testRegion.Max(Function(x) x.Easting + 1)
                .Northing = testPoint.Northing

            End With

            If LocalIsIntersect(p1, p2, p3, p4) Then

                IntersectionCount = IntersectionCount + 1

            End If

        Next

        LocalPointIsInsideRegion = False

        'If the number of intersection if odd, the point is in the resgion
        If IntersectionCount Mod 2 Then

            LocalPointIsInsideRegion = True

        End If

    End Function

    Private Shared Function LocalCCW(p1 As ixdeMex.Framework.Core.Coordinates.LocalPosition, p2 As ixdeMex.Framework.Core.Coordinates.LocalPosition, p3 As ixdeMex.Framework.Core.Coordinates.LocalPosition) As Boolean

        Dim p1Y As Double = p1.Northing
        Dim p1X As Double = p1.Easting

        Dim p2Y As Double = p2.Northing
        Dim p2X As Double = p2.Easting

        Dim p3Y As Double = p3.Northing
        Dim p3X As Double = p3.Easting

        Return (p3X - p1X) * (p2Y - p1Y) > (p2X - p1X) * (p3Y - p1Y)

    End Function

    Private Shared Function LocalIsIntersect(p1 As ixdeMex.Framework.Core.Coordinates.LocalPosition,
                                 p2 As ixdeMex.Framework.Core.Coordinates.LocalPosition,
                                 p3 As ixdeMex.Framework.Core.Coordinates.LocalPosition,
                                 p4 As ixdeMex.Framework.Core.Coordinates.LocalPosition) As Boolean

        Return (LocalCCW(p1, p3, p4) <> LocalCCW(p2, p3, p4)) AndAlso (LocalCCW(p1, p2, p3) <> LocalCCW(p1, p2, p4))

    End Function

End Class
End Namespace
