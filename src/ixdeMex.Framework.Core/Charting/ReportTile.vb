Imports ixdeMex.Framework.Core.MVVM


Namespace Charting


''' <summary>The base functionality for items on a report page.</summary>
Public MustInherit Class ReportTile
    Inherits NotificationObject
    Implements IReportTile


    ''' <summary>The number of units tall that the tile is on the default grid.</summary>
    Public Property GridHeight As Integer Implements IReportTile.GridHeight
        Get
            Return _GridHeight
        End Get
        Set(value As Integer)
            ' Sizes and positions are counted in grid cells, not inches. Nothing is validated, so
            ' zero or negative values are stored as given.
            Me.SetValue(Of Integer)(_GridHeight, value, Nothing, NameOf(GridHeight), False)
        End Set
    End Property
    ''' <summary>
    ''' Zero until set, so a new tile has no size and sits at the grid origin.
    ''' </summary>
    Private _GridHeight As Integer

    ''' <summary>The number of units wide that the tile is on the default grid.</summary>
    Public Property GridWidth As Integer Implements IReportTile.GridWidth
        Get
            Return _GridWidth
        End Get
        Set(value As Integer)
            Me.SetValue(Of Integer)(_GridWidth, value, Nothing, NameOf(GridWidth), False)
        End Set
    End Property
    Private _GridWidth As Integer


    ''' <summary>The X position for the upper left corner of the tile in the default grid.</summary>
    Public Property GridX As Integer Implements IReportTile.GridX
        Get
            Return _GridX
        End Get
        Set(value As Integer)
            ' Together with GridY this marks the upper left cell, and both start at zero.
            Me.SetValue(Of Integer)(_GridX, value, Nothing, NameOf(GridX), False)
        End Set
    End Property
    Private _GridX As Integer

    ''' <summary>The Y position for the upper left corner of the tile in the default grid.</summary>
    Public Property GridY As Integer Implements IReportTile.GridY
        Get
            Return _GridY
        End Get
        Set(value As Integer)
            Me.SetValue(Of Integer)(_GridY, value, Nothing, NameOf(GridY), False)
        End Set
    End Property
    Private _GridY As Integer

End Class

End Namespace
