' Groups charts so they share a selected tool, a crosshair mode and a zoom command, and can keep
' axis extents aligned across every chart in the collection. Each collection change rebuilds one
' merged stream of all charts' extent changes. Axes coming out of that stream pass the sync-flag
' filter, and SyncAxes then copies their extents to matching axes. Property setters report changes
' through RaisePropertyChanged, which forwards to the collection's own change event.
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM
Imports DynamicData
Imports DynamicData.Binding

Namespace Charting
    ''' <summary>
    ''' Non-generic form that holds any IChart.
    ''' </summary>
    Public Class ChartCollection
        Inherits ChartCollection(Of IChart)

        Public Sub New()

        End Sub
    End Class

    Public Class ChartCollection(Of T As IChart)
        Inherits ObservableCollectionExtended(Of T)
        Implements IBindableObject

        Public Sub New()

            ' Switch drops the subscription to the previous set of charts on each collection
            ' change, so removed charts stop driving synchronization and added ones start. The
            ' sync flags are read at each emission, so toggling them needs no resubscription.
            Me.WhenCollectionChanged. _
                Select(Function(__) Me.Items.Select(Function(x) x.WhenExtentsChanged).Merge). _
                Switch. _
                BlockInternalUpdates(). _
                Where(Function(x) (Me.SyncVerticalExtents AndAlso x.IsVertical) OrElse (Me.SyncHorizontalExtents AndAlso x.IsHorizontal)). _
                Subscribe(AddressOf SyncAxes)

        End Sub

        Public ReadOnly Property ZoomToExtents As IObservableCommand = MVVM.ObservableCommand.Create()

        Private _SyncVerticalExtents As Boolean

        Public Property SyncVerticalExtents As Boolean
            Get
                Return _SyncVerticalExtents
            End Get
            Set(value As Boolean)
                Me.SetValue(_SyncVerticalExtents, value)
            End Set
        End Property

        Private _SyncHorizontalExtents As Boolean

        Public Property SyncHorizontalExtents As Boolean
            Get
                Return _SyncHorizontalExtents
            End Get
            Set(value As Boolean)
                Me.SetValue(_SyncHorizontalExtents, value)
            End Set
        End Property

        ''' <summary>
        '''   Sets the extents of all other axises
        ''' </summary>
        ''' <param name="targetAxis"> target axis </param>
        Private Sub SyncAxes(targetAxis As IAxis)
            ' Matches by Position across all charts, including other axes in the target's own
            ' chart, and excludes the target itself so it is not reassigned.
            For Each axis In Me.Items.SelectMany(Function(x) x.Axes). _
                               Where(Function(x) Not x Is targetAxis AndAlso targetAxis.Position = x.Position)

                axis.CurrentExtents = targetAxis.CurrentExtents
            Next
        End Sub


        Private _SelectedTool As ChartTool = ChartTool.Zoom

        Public Property SelectedTool As ChartTool
            Get
                Return _SelectedTool
            End Get
            Set(value As ChartTool)
                Me.SetValue(_SelectedTool, value)
            End Set
        End Property

        Private _Crosshairs As ChartCrosshairsMode = ChartCrosshairsMode.None

        Public Property Crosshairs As ChartCrosshairsMode
            Get
                Return _Crosshairs
            End Get
            Set(value As ChartCrosshairsMode)
                Me.SetValue(_Crosshairs, value)
            End Set
        End Property


        ''' <summary>
        ''' Exposes the base OnPropertyChanged through IBindableObject, so property changes are
        ''' reported on the collection's own PropertyChanged event.
        ''' </summary>
        Private Sub RaisePropertyChanged(args As ComponentModel.PropertyChangedEventArgs) Implements IBindableObject.RaisePropertyChanged
            MyBase.OnPropertyChanged(args)
        End Sub
    End Class

End Namespace
