Imports System.ComponentModel

Namespace Charting
	''' <summary>
	''' Defines polar heat map series.
	''' </summary>
	Public Interface IPolarHeatMapSeries : Inherits IPolarAxisSeries, ISeriesHasData

        ''' <summary>
        ''' Heat map cells as polar data values, read-only to consumers.
        ''' </summary>
        ReadOnly Property Data As IReadOnlyList(Of PolarDataValue)

	End Interface
End Namespace
