' Pairs an axis with a DataRange. FromViewport turns a pixel span of a viewport into data values
' through GetDataRangeForViewport and wraps the result with the axis that produced it. The
' DataRange overload only unpacks Min and Max. An instance cannot be changed after construction.
Namespace Charting

    Public Class AxisRange

        Public Shared Function FromViewport(axis As IAxis, viewportSize As Double, viewportRange As DataRange) As AxisRange
            Return FromViewport(axis, viewportSize, viewportRange.Min, viewportRange.Max)
        End Function

        Public Shared Function FromViewport(axis As IAxis, viewportSize As Double, viewportStart As Double, viewportEnd As Double) As AxisRange
            ' Checked here because the extension call on the next line would dereference axis.
            If axis Is Nothing Then Throw New ArgumentNullException("axis")
            ' This is DataRange.Invalid when the axis extents are invalid or an end is NaN, and it
            ' is still wrapped rather than rejected.
            Dim range = axis.GetDataRangeForViewport(viewportSize, viewportStart, viewportEnd)

            Return New AxisRange(axis, range)
        End Function

        Private _Axis As IAxis
        Private _Range As DataRange

        Public Sub New(axis As IAxis, range As DataRange)
            _Axis = axis
            _Range = range
        End Sub

        ''' <summary>
        ''' Provides access to the axis object that generated this Range.
        ''' </summary>
        Public ReadOnly Property Axis As IAxis
            Get
                Return _Axis
            End Get
        End Property

        ''' <summary>
        ''' Provides access to the Range represented by this object.
        ''' </summary>
        Public ReadOnly Property Range As DataRange
            Get
                Return _Range
            End Get
        End Property
    End Class

End Namespace
