' Keeps an observable list of chart points and tracks the X and Y extents of the points as items
' are added, removed, replaced or reset. Every change event goes through OnCollectionChanged into
' UpdateRanges, which updates the extents before listeners are told. Suspensions are nested
' counters: while one is open, change events and Count notifications are held back, and closing
' the outermost one raises a single Count, an "Item[]" notice and a Reset. The bulk methods pause
' only range tracking and recompute the extents once when they finish.
Imports ixdeMex.Framework.Core.MVVM
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reactive.Disposables
Imports System.Threading
Imports DynamicData
Imports DynamicData.Binding
Namespace Charting
Public Class DataPointCollection
    Inherits ObservableCollection(Of DataPoint)
    Implements IObservableCollection(Of DataPoint), IExtendedList(Of DataPoint), IBindableObject

    ''' <summary>
    ''' Depth of open SuspendNotifications scopes; change events are dropped entirely while it is
    ''' above zero.
    ''' </summary>
    Private _SuspendNotfications As Integer
    ''' <summary>
    ''' Depth of open SuspendNotifications or SuspendCount scopes; "Count" property notices are held
    ''' back while it is above zero.
    ''' </summary>
    Private _SuspendCount As Integer
    ''' <summary>
    ''' Set by SuspendRanges so per-item events skip range updates during bulk operations.
    ''' </summary>
    Private _SuspendRange As Boolean

    Private _XRange As DataRange = DataRange.Invalid
    Private _YRange As DataRange = DataRange.Invalid

    Public Property XRange As DataRange
        Get
            Return _XRange
        End Get
        Private Set(value As DataRange)
            Me.SetValue(_XRange, value)
        End Set
    End Property

    Public Property YRange As DataRange
        Get
            Return _YRange
        End Get
        Private Set(value As DataRange)
            Me.SetValue(_YRange, value)
        End Set
    End Property

    ''' <summary>
    ''' Only widens the current extents by the added points' own extents, so adding is cheap. A NaN
    ''' bound counts as unset and is simply replaced. Example: X is 0..10 and the added X values are
    ''' 4 and 15, so X becomes 0..15.
    ''' </summary>
    Private Sub RangeAdded(addedItems As IEnumerable(Of DataPoint))
        Dim ranges = CalculateRanges(addedItems)
        Dim xMin = XRange.Min
        Dim xMax = XRange.Max
        Dim yMin = YRange.Min
        Dim yMax = YRange.Max
        If Double.IsNaN(xMin) OrElse ranges.XRange.Min < xMin Then
            xMin = ranges.XRange.Min
        End If
        If Double.IsNaN(xMax) OrElse ranges.XRange.Max > xMax Then
            xMax = ranges.XRange.Max
        End If
        If Double.IsNaN(yMin) OrElse ranges.YRange.Min < yMin Then
            yMin = ranges.YRange.Min
        End If
        If Double.IsNaN(yMax) OrElse ranges.YRange.Max > yMax Then
            yMax = ranges.YRange.Max
        End If
        XRange = New DataRange(xMin, xMax)
        YRange = New DataRange(yMin, yMax)
    End Sub

    ''' <summary>
    ''' A full rescan is needed only when a removed point sat on a bound. Example: with X at 0..10,
    ''' removing x=5 changes nothing, while removing x=10 rescans the remaining points to find the
    ''' new maximum. Because one rescan covers all removed points, the loop stops after the first
    ''' match.
    ''' </summary>
    Private Sub RangeRemoved(removedItems As IEnumerable(Of DataPoint))
        If Me.Count = 0 Then
            InvalidateRanges()
            Exit Sub
        End If
        For Each item As DataPoint In removedItems
            If item.X = XRange.Min OrElse item.X = XRange.Max OrElse item.Y = YRange.Min OrElse item.Y = YRange.Max Then
                Dim ranges = CalculateRanges(Me)
                XRange = ranges.XRange
                YRange = ranges.YRange
                Exit Sub
            End If
        Next
    End Sub

    Private Sub RangeReset()
        If Me.Count = 0 Then
            InvalidateRanges()
            Exit Sub
        End If
        Dim ranges = CalculateRanges(Me)
        XRange = ranges.XRange
        YRange = ranges.YRange
    End Sub

    Private Sub InvalidateRanges()
        XRange = DataRange.Invalid
        YRange = DataRange.Invalid
    End Sub

    ''' <summary>
    ''' Begins with inverted sentinels, so any point pulls both bounds in. Callers check for an
    ''' empty collection first, except when adding.
    ''' </summary>
    Private Function CalculateRanges(items As IEnumerable(Of DataPoint)) As XYDataRange
        Dim xMin = Double.MaxValue
        Dim xMax = Double.MinValue
        Dim yMin = Double.MaxValue
        Dim yMax = Double.MinValue
        For Each item As DataPoint In items
            xMin = Math.Min(item.X, xMin)
            xMax = Math.Max(item.X, xMax)
            yMin = Math.Min(item.Y, yMin)
            yMax = Math.Max(item.Y, yMax)
        Next
        Return New XYDataRange(New DataRange(xMin, xMax), New DataRange(yMin, yMax))
    End Function

    ''' <summary>
    ''' While a count suspension is open, only "Count" notices are swallowed; all other properties
    ''' pass through.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        If e.PropertyName <> "Count" OrElse _SuspendCount <= 0 Then
            MyBase.OnPropertyChanged(e)
        End If
    End Sub

    Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
        ' A suppressed event also skips UpdateRanges. The Reset raised when the suspension closes
        ' triggers the full recompute.
        If _SuspendNotfications <= 0 Then
            UpdateRanges(e)
            MyBase.OnCollectionChanged(e)
        End If
    End Sub

    Private Sub UpdateRanges(e As NotifyCollectionChangedEventArgs)
        If Not _SuspendRange Then
            Select Case e.Action
                Case NotifyCollectionChangedAction.Add
                    RangeAdded(e.NewItems.Cast(Of DataPoint)())
                Case NotifyCollectionChangedAction.Remove
                    RangeRemoved(e.OldItems.Cast(Of DataPoint)())
                Case NotifyCollectionChangedAction.Replace
                    ' A replace can both drop a bound and add a new one, so the whole collection
                    ' is rescanned.
                    RangeReset()
                Case NotifyCollectionChangedAction.Reset
                    RangeReset()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' On disposal, the extents are rebuilt once from scratch. This is skipped while notifications
    ''' are suspended, because the Reset raised at the end of that suspension does the rebuild.
    ''' </summary>
    Private Function SuspendRanges() As IDisposable
        _SuspendRange = True
        Return Disposable.Create(Sub()
                                     _SuspendRange = False
                                     If _SuspendNotfications = 0 Then
                                         RangeReset()
                                     End If
                                 End Sub)
    End Function

    Public Function SuspendNotifications() As IDisposable Implements IObservableCollection(Of DataPoint).SuspendNotifications
        Interlocked.Increment(_SuspendNotfications)
        Interlocked.Increment(_SuspendCount)
        ' Only the disposal that brings each counter back to zero raises anything, so nested
        ' scopes produce a single round of notices.
        Return Disposable.Create(Sub()
                                     If Interlocked.Decrement(_SuspendCount) = 0 Then
                                         Me.RaisePropertyChanged("Count")
                                     End If
                                     If Interlocked.Decrement(_SuspendNotfications) = 0 Then
                                         Me.RaisePropertyChanged("Item[]")
                                         OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
                                     End If
                                 End Sub)
    End Function

    ''' <summary>
    ''' Captures Count now so that, on the outermost release, "Count" is raised only if the size
    ''' actually changed.
    ''' </summary>
    Public Function SuspendCount() As IDisposable Implements IObservableCollection(Of DataPoint).SuspendCount
        Interlocked.Increment(_SuspendCount)
        Dim originalCount = Me.Count
        Return Disposable.Create(Sub()
                                     If Interlocked.Decrement(_SuspendCount) = 0 AndAlso Me.Count <> originalCount Then
                                         Me.RaisePropertyChanged("Count")
                                     End If
                                 End Sub)
    End Function

    Private Sub ObservableCollectionMove(oldIndex As Integer, newIndex As Integer) Implements IObservableCollection(Of DataPoint).Move
        Move(oldIndex, newIndex)
    End Sub

    ''' <summary>
    ''' CheckReentrancy runs before clearing, so Load throws if it is called from inside a
    ''' CollectionChanged handler in a way ObservableCollection forbids. Each Clear and Add still
    ''' raises its own event, but the range rebuild waits for the end of the Using block.
    ''' </summary>
    Public Sub Load(items As IEnumerable(Of DataPoint)) Implements IObservableCollection(Of DataPoint).Load
        Using SuspendRanges()
            CheckReentrancy()
            Me.Clear()
            For Each item As DataPoint In items
                Me.Add(item)
            Next
        End Using
    End Sub

    Public Sub AddRange(collection As IEnumerable(Of DataPoint)) Implements IExtendedList(Of DataPoint).AddRange
        Using SuspendRanges()
            For Each item As DataPoint In collection
                Me.Add(item)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The index is advanced after each insert so the new items keep their input order.
    ''' </summary>
    Public Sub InsertRange(collection As IEnumerable(Of DataPoint), index As Integer) Implements IExtendedList(Of DataPoint).InsertRange
        Using SuspendRanges()
            For Each item As DataPoint In collection
                MyBase.InsertItem(index, item)
                index += 1
            Next
        End Using
    End Sub

    Public Sub RemoveRange(index As Integer, count As Integer) Implements IExtendedList(Of DataPoint).RemoveRange
        Using SuspendRanges()
            ' Removes at the same index each time, because every removal shifts the following
            ' items down into that slot.
            For i = 0 To count - 1
                Me.RemoveAt(index)
            Next
        End Using
    End Sub

    Private Sub ExtendedListMove(original As Integer, destination As Integer) Implements IExtendedList(Of DataPoint).Move
        Move(original, destination)
    End Sub

    ''' <summary>
    ''' Calls the base directly, so notices raised this way, including "Count", bypass the filter in
    ''' OnPropertyChanged.
    ''' </summary>
    Private Sub RaisePropertyChangedCore(args As PropertyChangedEventArgs) Implements IBindableObject.RaisePropertyChanged
        MyBase.OnPropertyChanged(args)
    End Sub
End Class
End Namespace
