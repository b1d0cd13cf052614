Namespace Core.Calcs
Public Class Trends

    ''' <summary>
    ''' Least-squares slope of YVals against XVals. Both loops run over XVals.Count, so YVals needs
    ''' at least that many entries. An empty YVals makes Average throw.
    ''' </summary>
    Public Shared Function CalcLinearRegressionSlope(ByVal XVals As IList(Of Double), ByVal YVals As IList(Of Double)) As Double

        'Calculates the slope of a least squares trendline 
        'of YVals (y axis) vs XVals (x axis).
        'XVals and YVals must be the same size

        Dim Slope As Double, Separations As Double

        Dim N As Integer

        ' AddXY accumulates Σx, AddX accumulates Σ(y - YMean), AddY accumulates Σx(y - YMean) and
        ' AddXSqr accumulates Σx². Centring Y leaves the slope unchanged because Σ(y - YMean) is
        ' zero.
        Dim AddXY As Double
        Dim AddX As Double
        Dim AddY As Double
        Dim AddXSqr As Double

        Dim YMean As Double
        Dim YsMinusYMean As IEnumerable(Of Double)

        ' Separations holds the Y-intercept, and TrendYVal is the fitted Y at each X.
        Dim TrendYVal As Double
        Dim TrendSeparations As List(Of Double)

        Dim Separation As Double

        'Calculate the average of the Y values
        YMean = YVals.Average

        'Create a vector of the differences of the Y values
        'from their mean value
        YsMinusYMean = From y In YVals Select y - YMean

        ' Example: X = 1,2,3 and Y = 2,4,6 give YMean 4, AddXY 6, AddX 0, AddY 4 and AddXSqr 14.
        ' So Slope = (3*4 - 6*0)/(3*14 - 36) = 2 and the intercept is 0. When all X values are
        ' equal the denominator is 0, and Slope comes out NaN or infinite.
        For N = 0 To XVals.Count - 1

            'Calculate the standard summatory values
            AddXY = AddXY + XVals(N)
            AddX = AddX + YsMinusYMean(N)
            AddY = AddY + XVals(N) * YsMinusYMean(N)
            AddXSqr = AddXSqr + XVals(N) ^ 2

        Next

        'Calculate the slope of the best fit line 
        Slope = (XVals.Count * AddY - AddXY * AddX) / _
            (XVals.Count * AddXSqr - AddXY ^ 2)

        'Calculate the Y-intercept
        Separations = (AddX - Slope * AddXY) / (XVals.Count) + YMean

        'Create a new place to store the separations
        TrendSeparations = New List(Of Double)

        'This code isn't needed to calculated the slope,
        'but it can come in handy
        For N = 0 To XVals.Count - 1

            'Calculate the Y value of the best-fit trendline
            'at x = XVals(N)
            TrendYVal = Slope * XVals(N) + Separations

            'Calculate the separation between the trendline and
            'the real Y value at x = XVals(N)
            Separation = YsMinusYMean(N) + YMean - TrendYVal

            ' Only the absolute gap is kept, so whether a point lies above or below the line is
            ' lost.
            TrendSeparations.Add(Math.Abs(Separation))

        Next

        ' An empty XVals leaves TrendSeparations empty, and Average then throws.
        Dim TrendSeparationAvg = TrendSeparations.Average()

        ' The separations are dropped here. CalcLinearRegressionSlope2 returns them along with the
        ' slope.
        Return Slope

    End Function

    ''' <summary>
    ''' Same fit and same input rules as CalcLinearRegressionSlope, but the per-point separations
    ''' are returned too.
    ''' </summary>
    Public Shared Function CalcLinearRegressionSlope2(ByVal XVals As IList(Of Double), ByVal YVals As IList(Of Double)) As LinearRegressionResult

        'Calculates the slope of a least squares trendline 
        'of YVals (y axis) vs XVals (x axis).
        'XVals and YVals must be the same size

        Dim Slope As Double, Separations As Double

        Dim N As Integer

        Dim AddXY As Double
        Dim AddX As Double
        Dim AddY As Double
        Dim AddXSqr As Double

        Dim YMean As Double
        Dim YsMinusYMean As IEnumerable(Of Double)

        Dim TrendYVal As Double
        Dim TrendSeparations As List(Of Double)

        Dim Separation As Double

        'Calculate the average of the Y values
        YMean = YVals.Average

        'Create a vector of the differences of the Y values
        'from their mean value
        YsMinusYMean = From y In YVals Select y - YMean

        For N = 0 To XVals.Count - 1

            'Calculate the standard summatory values
            AddXY = AddXY + XVals(N)
            AddX = AddX + YsMinusYMean(N)
            AddY = AddY + XVals(N) * YsMinusYMean(N)
            AddXSqr = AddXSqr + XVals(N) ^ 2

        Next

        'Calculate the slope of the best fit line 
        Slope = (XVals.Count * AddY - AddXY * AddX) /
            (XVals.Count * AddXSqr - AddXY ^ 2)

        'Calculate the Y-intercept
        Separations = (AddX - Slope * AddXY) / (XVals.Count) + YMean

        'Create a new place to store the separations
        TrendSeparations = New List(Of Double)

        'This code isn't needed to calculated the slope,
        'but it can come in handy
        For N = 0 To XVals.Count - 1

            'Calculate the Y value of the best-fit trendline
            'at x = XVals(N)
            TrendYVal = Slope * XVals(N) + Separations

            'Calculate the separation between the trendline and
            'the real Y value at x = XVals(N)
            Separation = YsMinusYMean(N) + YMean - TrendYVal

            TrendSeparations.Add(Math.Abs(Separation))

        Next

        ' SeparationValues follows XVals order with one absolute distance per point. An empty
        ' XVals gives an empty list rather than an exception.
        Return New LinearRegressionResult With {.Slope = Slope, .SeparationValues = TrendSeparations}

    End Function

End Class

Public Class LinearRegressionResult

    Public Property Slope As Double
    Public Property SeparationValues As List(Of Double)

End Class
End Namespace
