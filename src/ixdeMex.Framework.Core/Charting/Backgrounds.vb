Imports ixdeMex.Framework.Core.Media

Namespace Charting

    ''' <summary>
    ''' A filled band across Range on an axis, with an optional pattern and title.
    ''' </summary>
    Public Class AxisAreaBackground
        Implements IAxisAreaBackground
        ''' <summary>
        ''' Values are stored as given. The color string is not parsed or checked here.
        ''' </summary>
        Public Sub New(range As DataRange, color As String, pattern As PatternStyle, Optional title As String = Nothing)
            _Range = range
            _Color = color
            _Pattern = pattern
            _Title = title
        End Sub

        Private _Title As String
        ''' <summary>
        ''' Optional label and may be Nothing. The same rule applies to every background's Title.
        ''' </summary>
        Public ReadOnly Property Title As String Implements IAxisBackground.Title
            Get
                Return _Title
            End Get
        End Property

        Private _Color As String
        ''' <summary>
        ''' Provides access to the color of this background in html hex format (#xxx) as a string.
        ''' </summary>
        ''' <remarks>May include alpha-values of the hex color code.</remarks>
        Public ReadOnly Property Color As String Implements IAxisAreaBackground.Color
            Get
                Return _Color
            End Get
        End Property

        Private _Pattern As PatternStyle
        ''' <summary>
        ''' Provides access to the interval pattern that is to be applied to the background color. 
        ''' </summary>
        Public ReadOnly Property Pattern As PatternStyle Implements IAxisAreaBackground.Pattern
            Get
                Return _Pattern
            End Get
        End Property

        Private _Range As DataRange
        ''' <summary>
        ''' Provides access to the actual range for this background.
        ''' </summary>
        Public ReadOnly Property Range As DataRange Implements IAxisAreaBackground.Range
            Get
                Return _Range
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Grid lines at the axis intervals, with two colors for alternating interval bands.
    ''' </summary>
    Public Class AxisGridLinesBackground
        Implements IAxisGridLinesBackground
        ''' <summary>
        ''' Lines default to #ddd at thickness 1. Both band colors default to all-zero eight-digit
        ''' values with zero alpha, so the bands are transparent unless colors are given.
        ''' </summary>
        Public Sub New(Optional color As String = "#ddd", Optional thickness As Double = 1, Optional title As String = Nothing, Optional intervalColor1 As String = "#00000000", Optional intervalColor2 As String = "#00000000")
            _LineColor = color
            _LineThickness = thickness
            _Title = title
            _IntervalColor1 = intervalColor1
            _IntervalColor2 = intervalColor2
        End Sub

        Private _LineColor As String
        ''' <summary>
        ''' Provides access to the color of the grid lines.
        ''' </summary>
        Public ReadOnly Property LineColor As String Implements IAxisGridLinesBackground.LineColor
            Get
                Return _LineColor
            End Get
        End Property

        Private _LineThickness As Double
        ''' <summary>
        ''' Provides access to the thickness of the grid lines.
        ''' </summary>
        Public ReadOnly Property LineThickness As Double Implements IAxisGridLinesBackground.LineThickness
            Get
                Return _LineThickness
            End Get
        End Property

        Private _IntervalColor1 As String
        ''' <summary>
        ''' Provides access to the color of the first interval area.
        ''' </summary>
        Public ReadOnly Property IntervalColor1 As String Implements IAxisGridLinesBackground.IntervalColor1
            Get
                Return _IntervalColor1
            End Get
        End Property

        Private _IntervalColor2 As String
        ''' <summary>
        ''' Provides access to the color of the second interval area.
        ''' </summary>
        Public ReadOnly Property IntervalColor2 As String Implements IAxisGridLinesBackground.IntervalColor2
            Get
                Return _IntervalColor2
            End Get
        End Property

        Private _Title As String
        Public ReadOnly Property Title As String Implements IAxisBackground.Title
            Get
                Return _Title
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A single marker line drawn across the chart at Value on this axis.
    ''' </summary>
    Public Class AxisLineBackground
        Implements IAxisLineBackground
        ''' <summary>
        ''' Thickness defaults to 1, matching the grid line default. Value is in the axis's own raw
        ''' units.
        ''' </summary>
        Public Sub New(value As Double, color As String, Optional title As String = Nothing, Optional thickness As Double = 1)
            _Value = value
            _Color = color
            _Title = title
            _Thickness = thickness
        End Sub

        Private _Title As String
        Public ReadOnly Property Title As String Implements IAxisBackground.Title
            Get
                Return _Title
            End Get
        End Property

        Private _Value As Double
        ''' <summary>
        ''' Provides access to the value at which this line should be drawn.
        ''' </summary>
        Public ReadOnly Property Value As Double Implements IAxisLineBackground.Value
            Get
                Return _Value
            End Get
        End Property

        Private _Color As String
        ''' <summary>
        ''' Provides access to the color of the line.
        ''' </summary>
        Public ReadOnly Property Color As String Implements IAxisLineBackground.Color
            Get
                Return _Color
            End Get
        End Property

        Private _Thickness As Double
        ''' <summary>
        ''' Provides access to the thickness of the line.
        ''' </summary>
        Public ReadOnly Property Thickness As Double Implements IAxisLineBackground.Thickness
            Get
                Return _Thickness
            End Get
        End Property
    End Class
End Namespace
