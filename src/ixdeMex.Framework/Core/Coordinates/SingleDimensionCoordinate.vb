Namespace Core.Coordinates
    ''' <summary>
    ''' A single reading along one axis (for example a height or an offset) taken at an epoch.
    ''' Velocity fits regression slopes to lists of these.
    ''' </summary>
    Public Class SingleDimensionCoordinate
        Public Property Epoch As DateTime
        Public Property Value As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal NewEpoch As DateTime, ByVal NewValue As Double)
            Epoch = NewEpoch
            Value = NewValue
        End Sub
    End Class
End Namespace
