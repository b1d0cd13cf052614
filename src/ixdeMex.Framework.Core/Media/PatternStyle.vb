Imports System
Imports Microsoft.VisualBasic

Namespace Media

    ''' <summary>
    ''' represents a pattern style
    ''' </summary>
    Public Enum PatternStyle
        ''' <summary>
        ''' regular solid color without any patterns
        ''' </summary>
        Solid

        ''' <summary>
        ''' stripes with 45 degrees slope. The foreground color is drawn
        ''' against the background color in a hatch pattern
        ''' </summary>
        StripeDiagonal

        ''' <summary>
        ''' stripes with a diagonal _\_ slope
        ''' </summary>
        StripeDiagonalAlt

        ''' <summary>
        ''' stripes with a horizontal slope
        ''' </summary>
        StripeHorizontal

        ''' <summary>
        ''' stripes with a vertical slope
        ''' </summary>
        StripeVertical

        ''' <summary>
        ''' a large checker pattern with squares of 4x4 pixels
        ''' </summary>
        CheckerLarge

        ''' <summary>
        ''' a small checker pattern with squares of 2x2 pixels
        ''' </summary>
        CheckerSmall

        ''' <summary>
        ''' a checker pattern with 1 pixel squares
        ''' </summary>
        CheckerDot

        ''' <summary>
        ''' a dotted pattern with 1 pixel dots, 4px apart
        ''' </summary>
        DotMedium

        ''' <summary>
        ''' a cross hatch pattern
        ''' </summary>
        Hatch

    End Enum

End Namespace
