Namespace Charting


''' <summary>Represents the parts of a report tile which contains image data and is required for rendering.</summary>
Public Interface IReportTileImage
    Inherits IReportTile

End Interface

End Namespace
