Imports ixdeMex.Framework.Core.MVVM


Namespace Charting


''' <summary>
''' Tile holding rich text. The text is stored as given, with no parsing, and changes are reported
''' through SetValue.
''' </summary>
Public Class ReportTileText
    Inherits ReportTile
    Implements IReportTileText

    ''' <summary>A rich-text representation of text to be displayed on a report.</summary>
    Public Property RichText As String Implements IReportTileText.RichText
        Get
            Return _RichText
        End Get
        Set(value As String)
            Me.SetValue(_RichText, value, Nothing, NameOf(RichText), False)
        End Set
    End Property
    Private _RichText As String

End Class

End Namespace
