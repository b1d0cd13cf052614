''' <summary>
''' this interface is implemented by series that currently support relative mode
''' </summary>
Public Interface ISeriesRelativeMode
    ''' <summary>
    ''' Which axis the series may use in relative mode; None disables it.
    ''' </summary>
    Property RelativeMode As Charting.SeriesRelativeModeAxis
End Interface
