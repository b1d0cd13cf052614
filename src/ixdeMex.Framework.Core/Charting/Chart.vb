Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

    ''' <summary>
    ''' A chart: its heading, axes, series and annotations. The series and annotations collections
    ''' give new items the chart's default axes, and the series keep each axis's DataRange.
    ''' </summary>
    Public Class Chart
        Inherits NotificationObject
        Implements IUpdatableChart

        ''' <summary>
        ''' Each collection is built with Me so it can reach its owning chart; all three exist
        ''' before the constructor returns, so no caller ever sees them as Nothing.
        ''' </summary>
        Public Sub New()
            _Axes = New AxesCollection(Me)
            _Series = New SeriesCollection(Me)
            _Annotations = New AnnotationsCollection(Me)
        End Sub

        Private _Heading As String
        Public Property Heading As String Implements IChart.Heading
            Get
                Return _Heading
            End Get
            Set(value As String)
                Me.SetValue(_Heading, value)
            End Set
        End Property

        ''' <summary>
        ''' ReadOnly and set only in the constructor, so Axes, Series and Annotations return the
        ''' same instances for the whole life of the chart.
        ''' </summary>
        Private ReadOnly _Axes As AxesCollection
        Public ReadOnly Property Axes As AxesCollection
            Get
                Return _Axes
            End Get
        End Property

        Private ReadOnly _Series As SeriesCollection
        Public ReadOnly Property Series As SeriesCollection
            Get
                Return _Series
            End Get
        End Property

        Private ReadOnly _Annotations As AnnotationsCollection
        Public ReadOnly Property Annotations As AnnotationsCollection
            Get
                Return _Annotations
            End Get
        End Property

        ''' <summary>
        ''' These private members hand out the same three collections through the interfaces, with
        ''' no copy: IChart sees them only as IEnumerable, while IUpdatableChart gets them as
        ''' IRangeList so it can change their contents.
        ''' </summary>
        Private ReadOnly Property IChart_Axes As IEnumerable(Of IAxis) Implements IChart.Axes
            Get
                Return _Axes
            End Get
        End Property

        Private ReadOnly Property IChart_Series As IEnumerable(Of ISeries) Implements IChart.Series
            Get
                Return _Series
            End Get
        End Property

        Private ReadOnly Property IChart_Annotations As IEnumerable(Of IAnnotation) Implements IChart.Annotations
            Get
                Return _Annotations
            End Get
        End Property

        ''' <summary>
        ''' Changes made through IUpdatableChart therefore show up at once in the public Axes,
        ''' Series and Annotations properties and through IChart.
        ''' </summary>
        Private ReadOnly Property IUpdatableChart_Axes As IRangeList(Of IAxis) Implements IUpdatableChart.Axes
            Get
                Return _Axes
            End Get
        End Property

        Private ReadOnly Property IUpdatableChart_Series As IRangeList(Of ISeries) Implements IUpdatableChart.Series
            Get
                Return _Series
            End Get
        End Property

        Private ReadOnly Property IUpdatableChart_Annotations As IRangeList(Of IAnnotation) Implements IUpdatableChart.Annotations
            Get
                Return _Annotations
            End Get
        End Property

    End Class

End Namespace
