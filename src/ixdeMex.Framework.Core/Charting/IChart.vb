Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Linq
Imports System.Reactive.Linq
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Collections


Namespace Charting


''' <summary>An object containing information about a selected range of a chart.</summary>
Public Class ChartSelection


    ''' <summary>Creates a chart selection from the information known about a particular viewport.</summary>
    ''' <param name="axes">The axes displayed on the viewport.</param>
    ''' <param name="viewportHorizontalRange">The horizontal portion of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportVerticalRange">The vertical portion of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportWidth">The width of the viewport, used for determining the density of selected data.</param>
    ''' <param name="viewportHeight">The height of the viewport, used for determining the density of selected data.</param>
    ''' <returns>A selection object which contains information necessary to find the data in the selected area. It can also be used to change the selection appearance.</returns>
    Public Shared Function CreateFromViewport(axes As IEnumerable(Of IAxis), viewportHorizontalRange As DataRange, viewportVerticalRange As DataRange, viewportWidth As Double, viewportHeight As Double) As ChartSelection
        ' Checked before the LINQ query so the exception names this argument.
        If (axes Is Nothing) Then
            Throw New System.ArgumentNullException(NameOf(axes))
        End If

        ' Every axis gets a range. Axes for which IsHorizontal is False are mapped with the height
        ' and vertical range. ToList calls FromViewport once per axis here, so the call is not
        ' repeated each time the query is enumerated.
        Dim r = axes _
            .Select(Function(x) If(x.IsHorizontal(), AxisRange.FromViewport(x, viewportWidth, viewportHorizontalRange), AxisRange.FromViewport(x, viewportHeight, viewportVerticalRange))) _
            .ToList

        Return New ChartSelection(r)
    End Function

    ''' <summary>Creates a chart selection representing the full range of values for the horizontal axis across the selected area in the vertical area indicated.</summary>
    ''' <param name="axes">The axes displayed on the viewport.</param>
    ''' <param name="viewportVerticalRange">The vertical portion of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportHeight">The height of the viewport, used for determining the density of selected data.</param>
    ''' <returns>A selection object which contains information necessary to find the data in the selected area. It can also be used to change the selection appearance.</returns>
    Public Shared Function CreateVerticalFromViewport(axes As IEnumerable(Of IAxis), viewportVerticalRange As DataRange, viewportHeight As Double) As ChartSelection
        ' Passes Min and Max straight through with no ordering check, so a range with Min above
        ' Max arrives as a start past its end.
        Return CreateVerticalFromViewport(axes, viewportVerticalRange.Min, viewportVerticalRange.Max, viewportHeight)
    End Function

    ''' <summary>Creates a chart selection representing the full range of values for the horizontal axis across the selected area in the vertical area indicated.</summary>
    ''' <param name="axes">The axes displayed on the viewport.</param>
    ''' <param name="viewportVerticalStart">The vertical starting point of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportVerticalEnd">The vertical ending point of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportHeight">The height of the viewport, used for determining the density of selected data.</param>
    ''' <returns>A selection object which contains information necessary to find the data in the selected area. It can also be used to change the selection appearance.</returns>
    Public Shared Function CreateVerticalFromViewport(axes As IEnumerable(Of IAxis), viewportVerticalStart As Double, viewportVerticalEnd As Double, viewportHeight As Double) As ChartSelection
        ' Checked before the LINQ query so the exception names this argument.
        If (axes Is Nothing) Then
            Throw New System.ArgumentNullException(NameOf(axes))
        End If

        ' Axes that are not vertical still appear in the selection, but with DataRange.Invalid
        ' (NaN bounds). Only vertical axes constrain the area, so readers of AxisRanges must check
        ' IsValid before using a range.
        Dim r = axes _
            .Select(Function(x) If(x.IsVertical(), AxisRange.FromViewport(x, viewportHeight, viewportVerticalStart, viewportVerticalEnd), New AxisRange(x, DataRange.Invalid))) _
            .ToList

        Return New ChartSelection(r)
    End Function

    ''' <summary>Creates a chart selection representing the full range of values for the vertical axis across the selected area in the horizontal area indicated.</summary>
    ''' <param name="axes">The axes displayed on the viewport.</param>
    ''' <param name="viewportHorizontalRange">The horizontal portion of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportWidth">The width of the viewport, used for determining the density of selected data.</param>
    ''' <returns>A selection object which contains information necessary to find the data in the selected area. It can also be used to change the selection appearance.</returns>
    Public Shared Function CreateHorizontalFromViewport(axes As IEnumerable(Of IAxis), viewportHorizontalRange As DataRange, viewportWidth As Double) As ChartSelection
        ' Checked before the LINQ query so the exception names this argument.
        If (axes Is Nothing) Then
            Throw New System.ArgumentNullException(NameOf(axes))
        End If

        ' Only horizontal axes get a real range. Every other axis is listed with
        ' DataRange.Invalid, so its range has NaN bounds.
        Dim r = axes _
            .Select(Function(x) If(x.IsHorizontal(), AxisRange.FromViewport(x, viewportWidth, viewportHorizontalRange), New AxisRange(x, DataRange.Invalid))) _
            .ToList

        Return New ChartSelection(r)
    End Function

    ''' <summary>Creates a chart selection representing the full range of values for the vertical axis across the selected area in the horizontal area indicated.</summary>
    ''' <param name="axes">The axes displayed on the viewport.</param>
    ''' <param name="viewportHorizontalStart">The horizontal starting point of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportHorizontalEnd">The horizontal ending point of the selected area represented by the viewport, given in terms of the chart's axes.</param>
    ''' <param name="viewportWidth">The width of the viewport, used for determining the density of selected data.</param>
    ''' <returns>A selection object which contains information necessary to find the data in the selected area. It can also be used to change the selection appearance.</returns>
    Public Shared Function CreateHorizontalFromViewport(axes As IEnumerable(Of IAxis), viewportHorizontalStart As Double, viewportHorizontalEnd As Double, viewportWidth As Double) As ChartSelection
        ' Checked before the LINQ query so the exception names this argument.
        If (axes Is Nothing) Then
            Throw New System.ArgumentNullException(NameOf(axes))
        End If

        ' Same mapping as the DataRange overload, with the start and end given separately instead
        ' of as Min and Max.
        Dim r = axes _
            .Select(Function(x) If(x.IsHorizontal(), AxisRange.FromViewport(x, viewportWidth, viewportHorizontalStart, viewportHorizontalEnd), New AxisRange(x, DataRange.Invalid))) _
            .ToList

        Return New ChartSelection(r)
    End Function


    ''' <summary>Initializes this instance of the ChartSelection class.</summary>
    ''' <param name="axisRanges">The axis ranges which will define the selection.</param>
    Public Sub New(axisRanges As IEnumerable(Of AxisRange))
        ' A Nothing sequence is rejected here rather than leaving AxisRanges unset.
        If (axisRanges Is Nothing) Then
            Throw New ArgumentNullException(NameOf(axisRanges))
        End If

        ' ToList copies the input, so later changes to the caller's collection do not alter the
        ' selection, and a lazy query runs exactly once.
        _AxisRanges = New System.Collections.ObjectModel.ReadOnlyCollection(Of AxisRange)(axisRanges.ToList)
    End Sub

    Private _AxisRanges As IReadOnlyCollection(Of AxisRange)


    ''' <summary>The axes and their ranges that define the selected area.</summary>
    Public ReadOnly Property AxisRanges As IReadOnlyCollection(Of AxisRange)
        Get
            Return Me._AxisRanges
        End Get
    End Property


    ''' <summary>A value range to use as a default if there is no preference for a range to represent the vertical chart area.</summary>
    Public ReadOnly Property DefaultVerticalRange As DataRange
        Get
            ' First throws InvalidOperationException when no vertical axis is present. The first
            ' vertical axis in order wins. The range can be Invalid if a horizontal-only factory
            ' built the selection.
            Return (From x In Me.AxisRanges Where x.Axis.IsVertical Select x.Range).First
        End Get
    End Property

    ''' <summary>A value range to use as a default if there is no preference for a range to represent the horizontal chart area.</summary>
    Public ReadOnly Property DefaultHorizontalRange As DataRange
        Get
            ' First throws InvalidOperationException when no horizontal axis is present. The first
            ' horizontal axis in order wins. The range can be Invalid if a vertical-only factory
            ' built the selection.
            Return (From x In Me.AxisRanges Where x.Axis.IsHorizontal Select x.Range).First
        End Get
    End Property

End Class


''' <summary>Provides extension methods for the IChart interface.</summary>
Public Module IChartExtensions

    ''' <summary>
    ''' Zooms every axis of the chart that is not already at its extents. The chart must not be
    ''' Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ZoomToExtents(chart As IChart)
        ' The list is materialized first, so the set of axes to zoom is fixed before any axis
        ' changes its state.
        Dim axesToZoom = (From x In chart.Axes Where Not x.IsZoomedToExtents()).ToList

        If (axesToZoom.Count > 0) Then
            For Each axis In axesToZoom
                axis.ZoomToExtents()
            Next
        End If
    End Sub

    ''' <summary>Gets an observable which produces the axis whose extents changed, following changes to the chart's axes when possible.</summary>
    ''' <param name="chart">The chart whose axes should be observed.</param>
    ''' <returns>An observable which produces each axis when its current extents change.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function WhenExtentsChanged(chart As IChart) As IObservable(Of IAxis)
        If (chart Is Nothing) Then
            Throw New System.ArgumentNullException(NameOf(chart))
        End If

        ' Merges CurrentExtents changes from the axes, each mapped to the axis that changed. False
        ' means no value is produced on subscription, only on later changes. The axis query is
        ' lazy, so each new subscription enumerates the axes present at that moment.
        Dim extentChanges = chart.Axes _
            .Select(Function(x) x.WhenValueChanged(Function(y) y.CurrentExtents, False).Select(Function(value) x)) _
            .Merge

        ' On every collection change, Switch drops the subscription to the old set of axes and
        ' subscribes again, which picks up added axes and releases removed ones.
        If (TypeOf chart.Axes Is INotifyCollectionChanged) Then
            Return CType(chart.Axes, INotifyCollectionChanged) _
                .WhenCollectionChanged(True) _
                .Select(Function(change) extentChanges) _
                .Switch
        Else
            ' Without collection notifications the axes are treated as fixed, so an axis added
            ' later is never observed.
            Return extentChanges
        End If
    End Function
End Module

End Namespace
