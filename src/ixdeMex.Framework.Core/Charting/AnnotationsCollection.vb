' Holds a chart's annotations and reacts to collection events through Rx subscriptions that are
' set up once in the constructor. Before an item is inserted, it may get an automatic color from
' the current color tracker. XY annotations may also get default axes from the owning chart. After
' an item is removed, its color is handed back to the tracker, which is rebuilt from the list
' whenever AutoColors changes.
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Media
Imports ixdeMex.Framework.Core.MVVM
Imports DynamicData.Binding
Imports System.Reactive.Linq

Namespace Charting

    Public Class AnnotationsCollection
        Inherits BindableCollection(Of IAnnotation)

        ''' <summary>
        ''' Owning chart, read at each insert to find its axes; the constructor rejects Nothing.
        ''' </summary>
        Private ReadOnly _Chart As Chart

        ''' <summary>
        ''' Tracks colors handed out from AutoColors; it is Nothing while AutoColors is Nothing,
        ''' which turns automatic coloring off.
        ''' </summary>
        Private _UsedColors As UsedColors

#Region "Init"

        ''' <summary>
        ''' Each filter below is checked on every event, so setting AutoColors or adding axes later
        ''' affects later inserts. Replacing AutoColors swaps in a new tracker, and removing an item
        ''' colored earlier then releases its color to the new tracker.
        ''' </summary>
        Public Sub New(chart As Chart)
            If chart Is Nothing Then Throw New ArgumentNullException(NameOf(chart))

            Me._Chart = chart

            'subscribe for autocolors changed
            Me.WhenValueChanged(Function(x) x.AutoColors).Select(Function(x) If(x Is Nothing, Nothing, New UsedColors(x))).
                Subscribe(Sub(x) Me._UsedColors = x)

            'set the color automatically
            Me.WhenBeforeInsertItem.Where(Function(__) Me._UsedColors IsNot Nothing).Subscribe(Sub(x) x.Color = Me._UsedColors.GetColor)

            'set the axes when added if they are not set
            Me.WhenBeforeInsertItem.OfType(Of IXYAxisAnnotation).Where(Function(__) Me._Chart.Axes.Count > 0).Subscribe(AddressOf ApplyDefaultAxes)

            'free the color
            Me.WhenAfterRemoveItem.Where(Function(__) Me._UsedColors IsNot Nothing).Subscribe(Sub(x) Me._UsedColors.Remove(x.Color))
        End Sub

#End Region 'Init

#Region "Properties"

        Private _AutoColors As IEnumerable(Of String)
        ''' <summary>
        ''' The colors to use in auto mode
        ''' </summary>
        Public Property AutoColors As IEnumerable(Of String)
            Get
                Return Me._AutoColors
            End Get
            Set(value As IEnumerable(Of String))
                Me.SetValue(Me._AutoColors, value)
            End Set
        End Property

#End Region 'Propeties

#Region "Private Helper"

        ''' <summary>
        ''' Fills only axes left Nothing, using the first vertical axis for Y and the first
        ''' horizontal one for X. If the chart has no axis of that orientation, FirstOrDefault
        ''' leaves the property Nothing.
        ''' </summary>
        Private Sub ApplyDefaultAxes(item As IXYAxisAnnotation)
            If (item.YAxis Is Nothing) Then
                item.YAxis = Me._Chart.Axes.Where(Function(x) x.IsVertical).FirstOrDefault
            End If

            If (item.XAxis Is Nothing) Then
                item.XAxis = Me._Chart.Axes.Where(Function(x) x.IsHorizontal).FirstOrDefault
            End If
        End Sub

#End Region 'Private Helper


    End Class

End Namespace
