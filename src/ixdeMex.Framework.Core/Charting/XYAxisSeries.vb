' Base for series plotted against one horizontal and one vertical axis. It stores both axes
' through SetValue so that SeriesCollection can react to "XAxis" and "YAxis" changes.
Imports ixdeMex.Framework.Core.MVVM
Namespace Charting
Public MustInherit Class XYAxisSeries
    Inherits Series
    Implements IXYAxisSeries


    Private _XAxis As IAxis
    Private _YAxis As IAxis

    Public Property XAxis As IAxis Implements IXYAxisSeries.XAxis
        Get
            Return _XAxis
        End Get
        Set(ByVal value As IAxis)
            Me.SetValue(_XAxis, value)
        End Set
    End Property

    Public Property YAxis As IAxis Implements IXYAxisSeries.YAxis
        Get
            Return _YAxis
        End Get
        Set(ByVal value As IAxis)
            Me.SetValue(_YAxis, value)
        End Set
    End Property


    ''' <summary>
    ''' Protected, so only derived series types can create instances.
    ''' </summary>
    Protected Sub New()

    End Sub

End Class
End Namespace
