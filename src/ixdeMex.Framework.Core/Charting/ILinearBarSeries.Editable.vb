' Adds editable stroke thickness and stroke colour to a data-point series.
Imports ixdeMex.Framework.Core.Media

Namespace Charting

	Public Interface ILinearBarSeries
		Inherits IDataPointSeries

		Property StrokeThickness As Double
		Property StrokeColor As ArgbColor

	End Interface

End Namespace
