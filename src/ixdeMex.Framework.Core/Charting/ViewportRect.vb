Namespace Charting

''' <summary>Represents a rectangle in viewport space.</summary>
Public Structure ViewportRect

    ''' <summary>Initializes this instance of the ViewportRect structure.</summary>
    ''' <param name="x">The X coordinate of the rectangle.  May be the left, right, or center, depending on the usage.</param>
    ''' <param name="y">The Y coordinate of the rectangle.  May be the top, bottom, or center, depending on the usage.</param>
    ''' <param name="width">The width of the rectangle.</param>
    ''' <param name="height">The height of the rectangle.</param>
    Public Sub New(x As Double, y As Double, width As Double, height As Double)
        ' The meaning of X and Y, whether an edge or the center, is left to the caller, and
        ' nothing is validated here.
        Me._X = x
        Me._Y = y
        Me._Width = width
        Me._Height = height
    End Sub

    ''' <summary>The X coordinate of the rectangle. May be the left, right, or center, depending on the usage.</summary>
    Public ReadOnly Property X As Double

    ''' <summary>The Y coordinate of the rectangle. May be the top, bottom, or center, depending on the usage.</summary>
    Public ReadOnly Property Y As Double

    ''' <summary>The width of the rectangle.</summary>
    Public ReadOnly Property Width As Double

    ''' <summary>The height of the rectangle.</summary>
    Public ReadOnly Property Height As Double


    ''' <summary>Gets whether or not this rectangle is valid.</summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' Only the size is checked, and X and Y may hold any value. A zero or NaN width or
            ' height is invalid, because NaN > 0 is False.
            Return Me.Width > 0 AndAlso Me.Height > 0
        End Get
    End Property
End Structure

End Namespace
