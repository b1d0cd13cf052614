Namespace Charting
Public Interface ISeriesRelativeMode

    ''' <summary>
    ''' Implementers must provide both a getter and a setter for this mode.
    ''' </summary>
    Property RelativeMode() As SeriesRelativeModeAxis

End Interface
End Namespace
