' XY annotation that carries a Text string to show, along with the title, color, visibility and
' axes it inherits.
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

    Public Class TextAnnotation
        Inherits XYAxisAnnotation
        Implements ITextAnnotation

        Private _Text As String
        ''' <summary>
        ''' The text to show
        ''' </summary>
        Public Property Text As String Implements ITextAnnotation.Text
            Get
                Return Me._Text
            End Get
            Set(value As String)
                Me.SetValue(Me._Text, value)
            End Set
        End Property
    End Class

End Namespace
