' XY annotation covering a rectangle defined by one data range per axis. It can be built empty,
' from two ranges, or from a chart selection whose axis ranges supply both the axes and the
' ranges. Both ranges start as DataRange.Invalid until they are set.
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

    Public Class RectangleAnnotation
        Inherits XYAxisAnnotation
        Implements IRectangleAnnotation

#Region "Init"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Axes stay Nothing here; AnnotationsCollection fills them on insert when the chart has
        ''' axes.
        ''' </summary>
        Public Sub New(xRange As DataRange, yRange As DataRange)

            Me.XRange = xRange
            Me.YRange = yRange
        End Sub

        ''' <summary>
        ''' Takes the first horizontal and the first vertical entry of AxisRanges. LINQ First throws
        ''' InvalidOperationException if either orientation is missing.
        ''' </summary>
        Public Sub New(selection As ChartSelection)

            If selection Is Nothing Then Throw New ArgumentNullException(NameOf(selection))

            'axes
            Dim xAxisRange = selection.AxisRanges.Where(Function(x) x.Axis.IsHorizontal).First
            Dim yAxisRange = selection.AxisRanges.Where(Function(x) x.Axis.IsVertical).First

            Me.XAxis = xAxisRange.Axis
            Me.XRange = xAxisRange.Range
            Me.YAxis = yAxisRange.Axis
            Me.YRange = yAxisRange.Range
        End Sub

#End Region 'Init

#Region "Properties"

        Private _XRange As DataRange = DataRange.Invalid
        ''' <summary>
        ''' Range in x direction
        ''' </summary>
        Public Property XRange As DataRange Implements IRectangleAnnotation.XRange
            Get
                Return Me._XRange
            End Get
            Set(value As DataRange)
                Me.SetValue(Me._XRange, value)
            End Set
        End Property

        Private _YRange As DataRange = DataRange.Invalid
        ''' <summary>
        ''' Range in y direction
        ''' </summary>
        Public Property YRange As DataRange Implements IRectangleAnnotation.YRange
            Get
                Return Me._YRange
            End Get
            Set(value As DataRange)
                Me.SetValue(Me._YRange, value)
            End Set
        End Property


#End Region 'Properties

    End Class

End Namespace
