' Provides the shared base for point-based chart series. It holds the X and Y data ranges that
' derived series fill in, and exposes the axes' value formatters and each subclass's displayed
' points through IDataPointSeries. It carries loading state and an error message through
' ILoadableSeries. Each settable property stores its value through SetValue under its own property
' name, and the abstract IDataPointSeries_Points lets each subclass choose which collection it
' reports.
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM
Imports System.Collections.Generic

Namespace Charting
Public MustInherit Class DataPointSeries
    Inherits XYAxisSeries
    Implements IDataPointSeries, ILoadableSeries

#Region " Data "
    ''' <summary>
    ''' Derived series assign this from their displayed points collection, not from the raw input,
    ''' so relative shifts show in the range.
    ''' </summary>
    Private _XRange As DataRange
    Protected Property XRange As DataRange
        Get
            Return _XRange
        End Get
        Set(value As DataRange)
            Me.SetValue(_XRange, value, Nothing, "XRange", False)
        End Set
    End Property

    Private _YRange As DataRange
    Protected Property YRange As DataRange
        Get
            Return _YRange
        End Get
        Set(value As DataRange)
            Me.SetValue(_YRange, value, Nothing, "YRange", False)
        End Set
    End Property
#End Region


#Region " IDataPointSeries implementation "
    Private ReadOnly Property XFormatter As Func(Of Double, String) Implements IDataPointSeries.XFormatter
        Get
            ' Null when no X axis is attached, because the null-conditional skips ValueFormatter.
            Return XAxis?.ValueFormatter
        End Get
    End Property

    Private ReadOnly Property YFormatter As Func(Of Double, String) Implements IDataPointSeries.YFormatter
        Get
            Return YAxis?.ValueFormatter
        End Get
    End Property

    ''' <summary>
    ''' Derived series return their displayed collection here, not the editable source.
    ''' </summary>
    Protected MustOverride ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint) Implements IDataPointSeries.Points
#End Region

#Region " ILoadableSeries "
    Private _IsLoading As Boolean
    Public Property IsLoading As Boolean Implements ILoadableSeries.IsLoading
        Get
            Return _IsLoading
        End Get
        Set(value As Boolean)
            Me.SetValue(_IsLoading, value, Nothing, "IsLoading", False)
        End Set
    End Property

    Private _ErrorMessage As String
    Public Property ErrorMessage As String Implements ILoadableSeries.ErrorMessage
        Get
            Return _ErrorMessage
        End Get
        Set(value As String)
            Me.SetValue(_ErrorMessage, value, Nothing, "ErrorMessage", False)
        End Set
    End Property
#End Region
End Class
End Namespace
