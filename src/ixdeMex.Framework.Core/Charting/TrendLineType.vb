Namespace Charting

    ''' <summary>
    ''' represents an enumeration of calculation types for trend lines
    ''' </summary>
    Public Enum TrendLineType
        ''' <summary>
        ''' calculates the simple moving average (SMA)
        ''' which is the mean of a previous n data.
        ''' </summary>
        SimpleAverage

        ''' <summary>
        ''' calculates the exponential moving average (EMA)
        ''' which gives less and less weight to data as they are further removed in time.
        ''' </summary>
        ExponentialAverage

        ''' <summary>
        ''' calculates the smoothed moving average (SMMA)
        ''' which is similar to exponential moving average, but uses half as much weight
        ''' </summary>
        ModifiedAverage

        ''' <summary>
        ''' calculates the cumulative moving average (CMA) which is the average of all
        ''' of the data up until the current datum point.
        ''' </summary>
        CumulativeAverage

        ''' <summary>
        ''' calculates the weighted moving average (WMA) which has linearly decreasing weights, 
        ''' each component of the time series is multiplied by a constant which is derived by
        ''' dividing the position of the component in the time series by the sum of the total
        ''' number of components. 
        ''' </summary>
        WeightedAverage

        ''' <summary>
        ''' represents a regular linear moving trend with a method of least squares
        ''' </summary>
        Linear
    End Enum

End Namespace
