Imports System.ComponentModel

Namespace Charting

    ''' <summary>
    ''' represents a series that is loadable
    ''' </summary>
    Public Interface ILoadableSeries
        Inherits INotifyPropertyChanged
        ''' <summary>
        ''' defines if the series is currently loading
        ''' </summary>
        ''' <returns></returns>
        Property IsLoading As Boolean
        ''' <summary>
        ''' loading error, where applicable
        ''' </summary>
        ''' <returns></returns>
        Property ErrorMessage As String
    End Interface

End Namespace
