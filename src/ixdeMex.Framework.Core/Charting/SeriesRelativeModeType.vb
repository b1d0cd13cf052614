Namespace Charting

    ''' <summary>
    ''' represents mode of determining a relative base starting point
    ''' </summary>
    Public Enum SeriesRelativeModeType
        ''' <summary>
        ''' no base point defined
        ''' </summary>
        None

        ''' <summary>
        ''' base is defined on first point
        ''' </summary>
        FirstPoint

        ''' <summary>
        ''' base is the average of all points
        ''' </summary>
        Average

    End Enum

End Namespace
