Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM


Namespace Charting


''' <summary>Represents a page to be exported in a report.</summary>
Public Class ReportPage
    Inherits NotificationObject
    Implements IReportPage

    ''' <summary>The title of the page in the report.</summary>
    Public Property Title As String Implements IReportPage.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            ' Routed through SetValue so a title change is reported to bindings.
            Me.SetValue(_Title, value, Nothing, NameOf(Title), False)
        End Set
    End Property
    Private _Title As String

    ''' <summary>The tiles to be displayed on the page.</summary>
    Public ReadOnly Property Tiles As IRangeList(Of IReportTile) Implements IReportPage.Tiles
        Get
            Return _Tiles
        End Get
    End Property
    ''' <summary>
    ''' Created once and exposed read-only, so bindings to Tiles stay attached while tiles are added
    ''' or removed.
    ''' </summary>
    Private ReadOnly _Tiles As New BindableCollection(Of IReportTile)

End Class

End Namespace
