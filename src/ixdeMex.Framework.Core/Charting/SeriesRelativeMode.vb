' Lists which axes a series is relative to: none, X, Y or both.
Namespace Charting
Public Enum SeriesRelativeMode
    None
    XAxis
    YAxis
    XYAxes
End Enum
End Namespace
