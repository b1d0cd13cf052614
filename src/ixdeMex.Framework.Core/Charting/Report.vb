Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM


Namespace Charting


''' <summary>Represents a report composed of pages of tiles.</summary>
Public Class Report
    Inherits NotificationObject
    Implements IReport

    ''' <summary>The title to be displayed on the report.</summary>
    Public Property Title As String Implements IReport.Title


    ''' <summary>The width and height of each grid cell, in inches.</summary>
    Public Property GridSize As Double Implements IReport.GridSize
        Set(value As Double)
            ' Routed through SetValue so the change is reported to bindings. The value is not
            ' range-checked, so zero or negative sizes are stored.
            Me.SetValue(Of Double)(_GridSize, value, Nothing, NameOf(GridSize), False)
        End Set
        Get
            Return _GridSize
        End Get
    End Property
    ''' <summary>
    ''' Defaults to cells of 10 inches, with 5 inches between tiles.
    ''' </summary>
    Private _GridSize As Double = 10

    ''' <summary>The amount of space to maintain between tiles, in inches.</summary>
    Public Property GridSpacing As Double Implements IReport.GridSpacing
        Set(value As Double)
            Me.SetValue(Of Double)(_GridSpacing, value, Nothing, NameOf(GridSpacing), False)
        End Set
        Get
            Return _GridSpacing
        End Get
    End Property
    Private _GridSpacing As Double = 5


    ''' <summary>The pages that compose the report.</summary>
    Public ReadOnly Property Pages As IRangeList(Of IReportPage) Implements IReport.Pages
        Get
            Return _Pages
        End Get
    End Property
    ''' <summary>
    ''' Created once and exposed read-only, so callers change its contents but never replace it, and
    ''' bindings to Pages stay attached.
    ''' </summary>
    Private ReadOnly _Pages As New BindableCollection(Of IReportPage)


End Class

End Namespace
