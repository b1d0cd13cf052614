' Base for annotations placed against a pair of axes, adding XAxis and YAxis to the shared
' annotation properties. Both axes start as Nothing. When the item is inserted,
' AnnotationsCollection assigns the chart's first horizontal and vertical axes to whichever one is
' still Nothing.
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

    Public MustInherit Class XYAxisAnnotation
        Inherits Annotation
        Implements IXYAxisAnnotation

        Private _XAxis As IAxis
        ''' <summary>
        ''' The axe belogning to X
        ''' </summary>
        Public Property XAxis As IAxis Implements IXYAxisAnnotation.XAxis
            Get
                Return Me._XAxis
            End Get
            Set(value As IAxis)
                Me.SetValue(Me._XAxis, value)
            End Set
        End Property


        Private _YAxis As IAxis
        ''' <summary>
        ''' The axe belonging to y
        ''' </summary>
        Public Property YAxis As IAxis Implements IXYAxisAnnotation.YAxis
            Get
                Return Me._YAxis
            End Get
            Set(value As IAxis)
                Me.SetValue(Me._YAxis, value)
            End Set
        End Property

    End Class

End Namespace
