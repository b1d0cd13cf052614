' Builds a rose plot by sorting polar values into angular segments and, within each segment, into
' colored radius bands. LoadData copies the points and records their radius range, derives the
' bands (Groups) from auto-picked axis bounds, then cuts the full angle into equal segments that
' count the points. Segments copy the current Groups when they are created, so the steps must run
' in the order data, groups, segments. A constructor subscription mirrors Groups into the legend
' bar, and RadialRange ends up as the largest share of points held by any one segment.
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Media
Imports ixdeMex.Framework.Core.MVVM
Imports System.Reactive.Linq

Namespace Charting
Public Class RosePlotSeries
    Inherits PolarAxisSeries
    Implements IRosePlotSeries
    Implements ILegendBarColor


#Region "Declarations"
    ''' <summary>
    ''' Backing store for Data; PopulateData rebuilds it on each load and Clear empties it.
    ''' </summary>
    Private ReadOnly _dataInternal As New DynamicData.Binding.ObservableCollectionExtended(Of PolarValue)
    Private ReadOnly _segmentsInternal As New DynamicData.Binding.ObservableCollectionExtended(Of IRosePlotSeriesSegment)
    Private ReadOnly _legendBarInternal As New DynamicData.Binding.ObservableCollectionExtended(Of ILegendBarColorItem)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Sets up the two subscriptions that keep HasData and LegendBar in step with the collections;
    ''' they live as long as the series itself.
    ''' </summary>
    Public Sub New()

        'Monitor the input data and set HasData accordingly
        _dataInternal.WhenCollectionChanged(False).Select(Function(x) x.Sender.Count > 0).Subscribe(Sub(x) HasData = x)

        'Update the legend bar collection whenever the groups collection is updated
        Groups.WhenCollectionChanged(False).Select(Function(x) x.Sender.Reverse).Subscribe(Sub(x) _legendBarInternal.BatchLoad(x))
    End Sub
#End Region

#Region "Input Properties"
    Private _HasData As Boolean
    ''' <summary>
    ''' Only the subscription on the data list sets this, so it becomes False again after Clear or
    ''' after loading an empty sequence.
    ''' </summary>
    Public Property HasData As Boolean Implements ISeriesHasData.HasData
        Get
            Return _HasData
        End Get
        Private Set(value As Boolean)
            Me.SetValue(_HasData, value, Nothing, "HasData", False)
        End Set
    End Property

    Public ReadOnly Property Data As IReadOnlyList(Of PolarValue) Implements IRosePlotSeries.Data
        Get
            Return _dataInternal
        End Get
    End Property

    ''' <summary>
    ''' Min and max of RadiusValue over the last loaded points; after an empty load it keeps the
    ''' DataRange.Invalid starting value.
    ''' </summary>
    Private _ActualDataRange As DataRange
    Public Property ActualDataRange As DataRange
        Get
            Return _ActualDataRange
        End Get
        Private Set(value As DataRange)
            Me.SetValue(_ActualDataRange, value, Nothing, "ActualDataRange", False)
        End Set
    End Property

    ''' <summary>
    ''' Palette ordered from the lowest radius band to the highest; GetColors stretches or trims a
    ''' copy of it to match the number of bands.
    ''' </summary>
    Public ReadOnly Property Colors As New DynamicData.Binding.ObservableCollectionExtended(Of ixdeMex.Framework.Core.Media.ArgbColor) From
        {
            New ixdeMex.Framework.Core.Media.ArgbColor("#5E4EA2"),
            New ixdeMex.Framework.Core.Media.ArgbColor("#41A3B3"),
            New ixdeMex.Framework.Core.Media.ArgbColor("#A1D9A5"),
            New ixdeMex.Framework.Core.Media.ArgbColor("#F1FBA3"),
            New ixdeMex.Framework.Core.Media.ArgbColor("#FFEB9E"),
            New ixdeMex.Framework.Core.Media.ArgbColor("#FDA45A"),
            New ixdeMex.Framework.Core.Media.ArgbColor("#E55146"),
            New ixdeMex.Framework.Core.Media.ArgbColor("#9E1542")
        }

    Public ReadOnly Property Groups As New DynamicData.Binding.ObservableCollectionExtended(Of RosePlotSeriesGroup)

    ''' <summary>
    ''' The default of 16 gives wedges of 22.5 degrees when TotalDegrees is 360; a new value only
    ''' takes effect on the next LoadData.
    ''' </summary>
    Private _NumberOfSegments As Integer = 16
    Public Property NumberOfSegments As Integer
        Get
            Return _NumberOfSegments
        End Get
        Set(value As Integer)
            Me.SetValue(_NumberOfSegments, value, Nothing, "NumberOfSegments", False)
        End Set
    End Property

    Private _AnglePadding As Double = 5
    Public Property AnglePadding As Double
        Get
            Return _AnglePadding
        End Get
        Set(value As Double)
            Me.SetValue(_AnglePadding, value, Nothing, "AnglePadding", False)
        End Set
    End Property
#End Region

#Region "Output Properties"
    Public ReadOnly Property LegendBar As IEnumerable(Of ILegendBarColorItem) Implements ILegendBarColor.LegendBar
        Get
            Return _legendBarInternal
        End Get
    End Property

    Public ReadOnly Property Segments As DynamicData.Binding.IObservableCollection(Of IRosePlotSeriesSegment) Implements IRosePlotSeries.Segments
        Get
            Return _segmentsInternal
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' The order matters: groups need ActualDataRange from PopulateData, and segments copy the
    ''' groups that exist when they are built.
    ''' </summary>
    Public Sub LoadData(data As IEnumerable(Of PolarValue))
        PopulateData(data)
        PopulateGroupsUsingAutoBounds()
        PopulateSegments()
    End Sub

    Private Sub PopulateData(values As IEnumerable(Of PolarValue))
        Dim range As DataRange = DataRange.Invalid

        ' Suspending notifications turns the whole reload into one collection change, so HasData
        ' is updated once rather than once per point.
        Using _dataInternal.SuspendNotifications()
            _dataInternal.Clear()

            For Each dataPoint In values
                _dataInternal.Add(dataPoint)
                range = range.UpdateRange(dataPoint.RadiusValue)
            Next
        End Using

        ActualDataRange = range
    End Sub

    Private Sub PopulateGroupsUsingEvenDataRange()
        ' Splits the data range into one equal band per color, so a range of 0 to 40 with 8 colors
        ' gives bands of 5. LoadData uses the auto-bounds variant instead.
        Dim intervalSize As Double = ActualDataRange.Range / Colors.Count
        Dim intervalMinRadius As Double = ActualDataRange.Min
        Dim intervalMaxRadius As Double = intervalMinRadius + intervalSize

        Using Groups.SuspendNotifications()
            Groups.Clear()

            For Each color As ixdeMex.Framework.Core.Media.ArgbColor In Colors
                Dim group = New RosePlotSeriesGroup(intervalMinRadius, intervalMaxRadius, color)
                Groups.Add(group)

                intervalMinRadius += intervalSize
                intervalMaxRadius += intervalSize
            Next
        End Using
    End Sub

    Private Sub PopulateGroupsUsingAutoBounds()
        Dim scale As New AxisScale
        ' Asks for as many intervals as there are colors, but the bounds may come back with a
        ' different Intervals count, which is why GetColors adjusts the palette.
        Dim bounds As AxisBounds = scale.PickAutoBounds(ActualDataRange, Colors.Count, False)
        Dim intervalCount As Integer = bounds.Intervals
        Dim intervalMinRadius As Double = bounds.MinValue
        ' Each band is StepSize wide and starts where the previous one ended, beginning at
        ' bounds.MinValue.
        Dim intervalMaxRadius As Double = bounds.MinValue + bounds.StepSize
        Dim colorBarList As List(Of ixdeMex.Framework.Core.Media.ArgbColor) = GetColors(intervalCount)

        Using Groups.SuspendNotifications()
            Groups.Clear()

            'Create groups
            For i As Integer = 0 To bounds.Intervals - 1
                Dim group = New RosePlotSeriesGroup(intervalMinRadius, intervalMaxRadius, colorBarList(i))
                Groups.Add(group)

                intervalMinRadius += bounds.StepSize
                intervalMaxRadius += bounds.StepSize
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns exactly intervalCount colors. It pads with black at the end, or removes colors near
    ''' the middle so that both ends of the palette are kept.
    ''' </summary>
    Private Function GetColors(intervalCount As Integer) As List(Of ixdeMex.Framework.Core.Media.ArgbColor)
        'Adjust color count to the interval count
        Dim colorBarList As List(Of ixdeMex.Framework.Core.Media.ArgbColor) = Colors.ToList

        'add black colors at the end until size matches
        While colorBarList.Count < intervalCount
            colorBarList.Add(ixdeMex.Framework.Core.Media.ArgbColor.Black)
        End While

        'remove colors from the middle until size matches
        While intervalCount < colorBarList.Count
            ' Math.Round rounds half to even. With 8 colors and 6 intervals it first removes index
            ' 3 (8/2-1 = 3), then index 2 (7/2-1 = 2.5, which rounds to 2).
            Dim removeAt As Double = (Math.Round((colorBarList.Count / 2) - 1, 0))
            colorBarList.RemoveAt(removeAt)
        End While

        Return colorBarList
    End Function

    Private Sub PopulateSegments()
        ' Each wedge covers an equal share of the angular axis.
        Dim segmentAngle As Double = AngularAxis.TotalDegrees / NumberOfSegments

        Using Segments.SuspendNotifications()
            Segments.Clear()
            CreateSegments(NumberOfSegments, segmentAngle)

            For Each point In Data
                ' Flooring the angle gives the wedge index. For example, 100 degrees with
                ' 22.5-degree wedges gives 4, the wedge from 90 to 112.5. Angles are expected to
                ' lie from 0 up to, but not including, TotalDegrees.
                Dim segmentIndex As Integer = CInt((Math.Floor(point.AngleValue / segmentAngle)))
                ' The cast to the concrete type is needed to reach AddData, which the interface
                ' doesn't expose.
                CType((Segments(segmentIndex)), RosePlotSeriesSegment).AddData(point)
            Next
        End Using

        'Having fully populated the segments it is now possible to determine the radial range
        Dim tmaxRadialPercent As Double = If(Segments.Count = 0 OrElse Data.Count = 0, 0, Segments.Select(Function(x) x.Data.Count / Data.Count).Max)
        ' The upper bound is a fraction, not a count. If 25 of 100 points fall in the fullest
        ' wedge, the range runs from 0 to 0.25.
        RadialRange = New DataRange(0, tmaxRadialPercent)
    End Sub

    Private Sub CreateSegments(segmentCount As Integer, segmentAngle As Double)
        For i As Integer = 0 To segmentCount - 1
            Dim startAngle As Double = i * segmentAngle
            Dim endAngle As Double = (i + 1) * segmentAngle
            ' Each segment builds its own per-band buckets from the Groups as they are now.
            ' Changing Groups afterwards doesn't affect segments that already exist.
            Dim segment = New RosePlotSeriesSegment(startAngle, endAngle, Groups)
            Segments.Add(segment)
        Next
    End Sub


    ''' <summary>
    ''' The Groups subscription empties the legend and the data subscription sets HasData to False.
    ''' ActualDataRange and RadialRange keep their last values.
    ''' </summary>
    Public Sub Clear()
        _dataInternal.Clear()
        Groups.Clear()
        Segments.Clear()
    End Sub
#End Region

End Class

''' <summary>
''' One radius band with its legend color; the bounds and color are fixed once constructed.
''' </summary>
Public Class RosePlotSeriesGroup
    Implements ILegendBarColorItem


    Public Sub New(startRadius As Double, endRadius As Double, color As ixdeMex.Framework.Core.Media.ArgbColor)
        _StartRadius = startRadius
        _EndRadius = endRadius
        _Color = color
        ' Produces labels such as "0 - 5" from the raw bounds, with no number formatting applied.
        _Label = $"{startRadius} - {endRadius}"
    End Sub

    Public ReadOnly Property StartRadius As Double
    Public ReadOnly Property EndRadius As Double
    Public ReadOnly Property Color As ixdeMex.Framework.Core.Media.ArgbColor Implements ILegendBarColorItem.Color
    Public ReadOnly Property Label As String Implements ILegendBarColorItem.Label
End Class

''' <summary>
''' One angular wedge holding all of its points plus one bucket per radius band.
''' </summary>
Public Class RosePlotSeriesSegment
    Implements IRosePlotSeriesSegment

#Region "Declarations"
    Private ReadOnly _groups As List(Of RosePlotSeriesSegmentGroup)
    Private ReadOnly _data As New List(Of PolarValue)
#End Region

#Region "Constructor"
    Public Sub New(startAngle As Double, endAngle As Double, groups As IEnumerable(Of RosePlotSeriesGroup))
        _StartAngle = startAngle
        _EndAngle = endAngle
        ' Wraps each band in a fresh bucket, so every segment counts its own points per band.
        _groups = groups.Select(Function(x) New RosePlotSeriesSegmentGroup(x)).ToList
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property StartAngle As Double Implements IRosePlotSeriesSegment.StartAngle
    Public ReadOnly Property EndAngle As Double Implements IRosePlotSeriesSegment.EndAngle
    Public ReadOnly Property Data As IReadOnlyList(Of PolarValue) Implements IRosePlotSeriesSegment.Data
        Get
            Return _data
        End Get
    End Property

    Public ReadOnly Property Groups As IReadOnlyList(Of IRosePlotSeriesSegmentGroup) Implements IRosePlotSeriesSegment.Groups
        Get
            Return _groups
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' A point is always added to the segment's own data, but only to the first band whose
    ''' inclusive range holds its radius. A boundary value such as 5, shared by bands 0–5 and 5–10,
    ''' goes to the lower band, and a radius outside all bands belongs to no band.
    ''' </summary>
    Public Sub AddData(value As PolarValue)
        _data.Add(value)

        'Determine which group this new data belongs to and add it
        For Each group In _groups
            If value.RadiusValue >= group.StartRadius AndAlso value.RadiusValue <= group.EndRadius Then
                group.AddData(value)
                Exit Sub
            End If
        Next
    End Sub
#End Region

End Class

''' <summary>
''' Holds one band's points within a single segment, reading its bounds and color through to the
''' shared group.
''' </summary>
Public Class RosePlotSeriesSegmentGroup
    Implements IRosePlotSeriesSegmentGroup

#Region "Declarations"
    Private ReadOnly _group As RosePlotSeriesGroup
    Private ReadOnly _data As New List(Of PolarValue)
#End Region

#Region "Constructor"
    Public Sub New(group As RosePlotSeriesGroup)
        _group = group
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property StartRadius As Double
        Get
            Return _group.StartRadius
        End Get
    End Property

    Public ReadOnly Property EndRadius As Double
        Get
            Return _group.EndRadius
        End Get
    End Property

    Public ReadOnly Property Color As ixdeMex.Framework.Core.Media.ArgbColor Implements IRosePlotSeriesSegmentGroup.Color
        Get
            Return _group.Color
        End Get
    End Property

    Public ReadOnly Property Data As IReadOnlyList(Of PolarValue) Implements IRosePlotSeriesSegmentGroup.Data
        Get
            Return _data
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub AddData(value As PolarValue)
        _data.Add(value)
    End Sub
#End Region

End Class
End Namespace
