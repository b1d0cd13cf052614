' A polar series that holds heat map cells and a colour gradient that maps their data values onto
' the Colors palette. LoadData replaces the whole cell list in one batch. In the same pass it
' derives the radial range from 0 to the largest radius and the range of data values. It then
' builds a gradient whose stops are evenly spaced over bounds picked automatically from that value
' range, with one palette colour per stop. Clear only empties the list and lowers HasData, and
' consumers read the cells through the read-only Data view.
Imports System.Collections.ObjectModel
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Framework.Core.Media
Imports DynamicData.Binding

Namespace Charting
    Public Class PolarHeatMapSeries
        Inherits PolarAxisSeries
        Implements IPolarHeatMapSeries

#Region "Fields"
        ''' <summary>
        ''' The backing list is private. Outside code sees it only through Data, so only LoadData
        ''' and Clear change it.
        ''' </summary>
        Private ReadOnly _dataInternal As New ObservableCollectionExtended(Of PolarDataValue)
        ''' <summary>
        ''' The scaler is used by LoadData to pick the gradient bounds.
        ''' </summary>
        Private ReadOnly _scaler As New AxisScale
#End Region

#Region "Properties"
        ''' <summary>
        ''' The palette is ordered from low to high values. Its count sets how many intervals are
        ''' requested for the gradient, and stop i takes Colors(i).
        ''' </summary>
        Public ReadOnly Property Colors As ObservableCollectionExtended(Of ArgbColor) = New ObservableCollectionExtended(Of ArgbColor) From {
                    New ArgbColor("#5E4EA2"), ' Purple
                    New ArgbColor("#41A3B3"), ' Teal
                    New ArgbColor("#A1D9A5"), ' Green
                    New ArgbColor("#F1FBA3"), ' Yellow/green
                    New ArgbColor("#FFEB9E"), ' Yellow
                    New ArgbColor("#FDA45A"), ' Yellow/red
                    New ArgbColor("#E55146"), ' Red
                    New ArgbColor("#9E1542")} ' Purple
        ''' <summary>
        ''' The read-only wrapper reflects the internal list live, so each LoadData or Clear shows
        ''' up through it.
        ''' </summary>
        Public ReadOnly Property Data As ReadOnlyObservableCollection(Of PolarDataValue) = New ReadOnlyObservableCollection(Of PolarDataValue)(_dataInternal)

        Private _HasData As Boolean
        Public Property HasData As Boolean Implements IPolarHeatMapSeries.HasData
            Get
                Return _HasData
            End Get
            Private Set(value As Boolean)
                Me.SetValue(_HasData, value, Nothing, "HasData", False)
            End Set
        End Property

        Private _ValueRange As DataRange
        Public Property ValueRange As DataRange
            Get
                Return _ValueRange
            End Get
            Private Set(value As DataRange)
                Me.SetValue(_ValueRange, value, Nothing, "ValueRange", False)
            End Set
        End Property

        Private _Gradient As LinearGradient
        Public Property Gradient As LinearGradient
            Get
                Return _Gradient
            End Get
            Private Set(value As LinearGradient)
                Me.SetValue(_Gradient, value, Nothing, "Gradient", False)
            End Set
        End Property

        Private ReadOnly Property IPolarHeatMapSeries_Data As IReadOnlyList(Of PolarDataValue) Implements IPolarHeatMapSeries.Data
            Get
                Return Data
            End Get
        End Property
#End Region

#Region "Methods"

        Public Sub LoadData(data As IEnumerable(Of PolarDataValue))
            Dim maxRadius As Double = 0.0
            Dim newRange = DataRange.Invalid

            ' Notifications are held back until the Using block ends, so listeners see the whole
            ' replacement as one change rather than one per cell.
            Using _dataInternal.SuspendNotifications()
                _dataInternal.Clear()

                For Each dataValue In data
                    _dataInternal.Add(dataValue)
                    ' maxRadius starts at 0, so negative radii never lower it.
                    maxRadius = Math.Max(maxRadius, dataValue.RadiusValue)
                    newRange = newRange.UpdateRange(dataValue.DataValue)
                Next

                ' For example, radii 2 and 5 give a range of 0 to 5. An empty input, or one with
                ' only non-positive radii, gives Invalid.
                Me.RadialRange = If(maxRadius <= 0, DataRange.Invalid, New DataRange(0, maxRadius))

                Me.ValueRange = newRange

                ' The scaler is asked for bounds that split the value range into at most as many
                ' intervals as there are palette colours.
                Dim gradientBounds = Me._scaler.PickAutoBounds(newRange, Colors.Count, False)

                ' Create equally-spaced gradient stop values from the given axisbounds 
                Dim gradientStops As New List(Of GradientStop)
                ' Colors(i) stays in range only while Intervals does not exceed Colors.Count.
                For i As Integer = 0 To gradientBounds.Intervals - 1
                    Dim ca As ArgbColor = Colors(i)
                    ' Stops are evenly spaced: MinValue 0 and StepSize 10 give stops at 0, 10, 20
                    ' and so on.
                    Dim gsv As Double = (gradientBounds.MinValue + gradientBounds.StepSize * i)
                    Dim stop1 = New GradientStop(ca, gsv)
                    gradientStops.Add(stop1)
                Next

                Me.Gradient = New LinearGradient(gradientStops)
            End Using

            ' HasData is set after the Using block, so its change is raised after the batched list
            ' notification.
            Me.HasData = Me._dataInternal.Count > 0
        End Sub

        ''' <summary>
        ''' Clear empties the data and sets HasData to False. RadialRange, ValueRange and Gradient
        ''' keep their last values.
        ''' </summary>
        Public Sub Clear()
            _dataInternal.Clear()
            Me.HasData = False
        End Sub

#End Region

    End Class
End Namespace
