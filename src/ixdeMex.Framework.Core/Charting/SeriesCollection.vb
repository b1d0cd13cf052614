' Holds a chart's series and keeps the chart's axes and automatic colors consistent with them. The
' constructor wires insert and remove hooks: before insert, a color and default axes are assigned;
' after insert or remove, the affected axes recompute their data range from the series bound to
' them. Bulk operations suppress the per-item axis refresh and instead refresh every chart axis
' once. A color-usage map is rebuilt from AutoColors, and a switched subscription follows property
' changes on whichever series are currently in the collection.
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.ObservableExt
Imports System.Reactive.Subjects
Namespace Charting
Public Class SeriesCollection
    Inherits BindableCollection(Of ISeries)
    Private _AutoColorsMap As Dictionary(Of String, Integer)
    Public Sub New(chart As Chart)
        If chart Is Nothing Then Throw New ArgumentNullException("chart")
        _Chart = chart
        ' Subscription
        WhenBeforeInsertItem.Subscribe(Sub(x)
                                           ApplyColor(x)
                                           ApplyDefaultAxes(x)
                                       End Sub)

        WhenAfterInsertItem.Subscribe(Sub(x) RefreshAxes(x))

        WhenAfterRemoveItem.Subscribe(Sub(x) RemoveItemColor(x))
        ' Suppressed during bulk operations, which refresh all axes afterwards instead. The color
        ' count is still decremented for each item.
        WhenAfterRemoveItem.Where(Function(y) Not _SuppressRemoveItem).Subscribe(Sub(x) RefreshAxes(x))

        ' Auto Color Management
        Observable.Merge(Of Unit)(Me.WhenPropertyValueChanged(Function(x) x.AutoColors).ToUnit(), Me.WhenCollectionEmpty().ToUnit()).Select(Function(u)
                                                                                                                                                                                     Dim colors = _AutoColors
                                                                                                                                                                                     If colors Is Nothing Then Return Nothing
                                                                                                                                                                                     Return colors.ToDictionary(Function(x) x, Function(x) (Me.Where(Function(y) y.Color = x).Count))

                                                                                                                                                                                 End Function).Subscribe(Sub(x) _AutoColorsMap = x)


        ' Each collection change replaces the subscription set with one covering the current
        ' series, so series that have been removed stop reaching OnSeriesPropertyChanged.
        WhenCollectionChanged().Select(Function(u) Me.Select(Function(x) x.WhenAnyPropertyChanged()).Merge).Switch.Subscribe(Sub(x) OnSeriesPropertyChanged(x.Sender, x.EventArgs))
    End Sub

    Private _AutoColors As IEnumerable(Of String)
    Public Property AutoColors() As IEnumerable(Of String)
        Get
            Return _AutoColors
        End Get
        Set(value As IEnumerable(Of String))
            Me.SetValue(_AutoColors, value)
        End Set
    End Property


    Private _SuppressAddItem As Boolean

    Private _SuppressRemoveItem As Boolean
    Private ReadOnly _Chart As Chart

    Protected Overrides Sub ClearItems()
        ' The flag is reset straight after the base call, and one RefreshAxes then covers every
        ' chart axis, including any an item was removed from.
        _SuppressRemoveItem = True
        MyBase.ClearItems()
        _SuppressRemoveItem = False
        RefreshAxes()
    End Sub

    Public Overrides Sub RemoveRange(collection As IEnumerable(Of ISeries))
        _SuppressRemoveItem = True
        MyBase.RemoveRange(collection)
        _SuppressRemoveItem = False
        RefreshAxes()
    End Sub

    Public Overrides Sub ReplaceAll(collection As IEnumerable(Of ISeries))
        _SuppressRemoveItem = True
        MyBase.ReplaceAll(collection)
        _SuppressRemoveItem = False
        RefreshAxes()
    End Sub

    Private Sub RefreshAxes(item As ISeries)
        If TypeOf item Is IXYAxisSeries Then
            Dim seriesItem = CType(item, IXYAxisSeries)
            Me.RefreshXAxis(seriesItem.XAxis)
            Me.RefreshYAxis(seriesItem.YAxis)
        End If
    End Sub

    Private Sub RefreshAxes()
        For Each axis In _Chart.Axes
            If axis.IsHorizontal Then
                RefreshXAxis(axis)
            Else
                RefreshYAxis(axis)
            End If
        Next

    End Sub

    Private Sub RefreshXAxis(axis As IAxis)
        If axis Is Nothing Then Exit Sub
        ' An axis' data range is the combination of the X ranges of all range-aware series bound
        ' to that exact axis instance.
        axis.DataRange = Me.OfType(Of IXYAxisRangeSeries).Where(Function(x) x.XAxis Is axis).Select(Function(x) x.XRange).Combine()
    End Sub
    Private Sub RefreshYAxis(axis As IAxis)
        If axis Is Nothing Then Exit Sub
        axis.DataRange = Me.OfType(Of IXYAxisRangeSeries).Where(Function(x) x.YAxis Is axis).Select(Function(x) x.YRange).Combine()
    End Sub

    Private Sub ApplyDefaultAxes(item As ISeries)
        If TypeOf item Is IXYAxisSeries Then
            Dim seriesItem = CType(item, IXYAxisSeries)

            ' With no chart axes there is nothing to assign, so the series keeps Nothing. Axes
            ' already set are left untouched.
            If _Chart.Axes.Count = 0 Then Exit Sub

            If seriesItem.YAxis Is Nothing Then
                seriesItem.YAxis = _Chart.Axes.Where(Function(x) x.IsVertical()).FirstOrDefault
            End If
            If seriesItem.XAxis Is Nothing Then
                seriesItem.XAxis = _Chart.Axes.Where(Function(x) x.IsHorizontal()).FirstOrDefault
            End If
        ElseIf TypeOf item Is Series Then
            CType(item, Series).ApplyDefaultAxes(_Chart.Axes)
        End If

    End Sub

    Private Sub ApplyColor(item As ISeries)
        ' A series that already has a color from the palette is counted. One with no color gets
        ' the least used palette color. A non-empty color outside the palette is neither changed
        ' nor counted.
        If _AutoColorsMap Is Nothing OrElse _AutoColorsMap.Count = 0 Then Exit Sub

        If Not (item.Color Is Nothing) AndAlso _AutoColorsMap.ContainsKey(item.Color) Then
            _AutoColorsMap(item.Color) += 1
        ElseIf String.IsNullOrEmpty(item.Color) Then
            Dim color = GetLeastUsedColor()
            item.Color = color
            _AutoColorsMap(color) += 1
        End If


    End Sub

    Private Sub RemoveItemColor(item As ISeries)
        If _AutoColorsMap IsNot Nothing AndAlso Not (item.Color Is Nothing) AndAlso _AutoColorsMap.ContainsKey(item.Color) Then
            _AutoColorsMap(item.Color) -= 1
        End If
    End Sub


    Private Sub OnSeriesPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If TypeOf (sender) Is IXYAxisRangeSeries Then
            Dim item = CType(sender, IXYAxisRangeSeries)
            Select Case e.PropertyName
                Case "XRange"
                    RefreshXAxis(item.XAxis)
                Case "YRange"
                    RefreshYAxis(item.YAxis)
                ' Changing an axis binding can affect both the old and new axes, so every chart
                ' axis is refreshed.
                Case "XAxis", "YAxis"
                    RefreshAxes()
            End Select

        End If
    End Sub


    Public Function GetSeriesForAxis(axis As IAxis) As List(Of IXYAxisSeries)
        ' Horizontal axes are matched against a series' XAxis; all other axes are matched against
        ' YAxis.
        Return Me.OfType(Of IXYAxisSeries).Where(Function(x) If(axis.IsHorizontal, x.XAxis Is axis, x.YAxis Is axis)).ToList
    End Function

    ''' <summary>
    ''' Return the least used color.
    ''' If the color is not yet used, return this color
    ''' Otherwise, return the least used color. If more than one, return the first color of the list.
    ''' </summary>
    Public Function GetLeastUsedColor() As String
        ' OrderBy is stable, so among tied counts the entry met first when enumerating the map
        ' wins. Callers must ensure the map is populated.
        Return _AutoColorsMap.OrderBy(Function(x) x.Value).Select(Function(x) x.Key).FirstOrDefault
    End Function
End Class
End Namespace
