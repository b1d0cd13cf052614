' An image tile that adds nothing to ReportTile's grid placement and size.
Namespace Charting


Public Class ReportTileImage
    Inherits ReportTile
    Implements IReportTileImage


End Class

End Namespace
