Namespace Charting

    ''' <summary>
    ''' represents a series trend line axis type
    ''' </summary>
    Public Enum TrendLineAxis
        ''' <summary>
        ''' the trend line is based on X axis
        ''' </summary>
        XAxis

        ''' <summary>
        ''' the trend line is based on Y axis
        ''' </summary>
        YAxis
    End Enum

End Namespace
