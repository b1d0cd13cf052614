Imports System.ComponentModel

Namespace Charting

    ''' <summary>
    ''' represents a series
    ''' </summary>
    Public Interface ISeries
        Inherits INotifyPropertyChanged, MVVM.INotifier
        ''' <summary>
        ''' series title
        ''' </summary>
        ''' <returns></returns>
        Property Title As String
        ''' <summary>
        ''' series legend
        ''' </summary>
        ''' <returns></returns>
        Property Legend As Object
        ''' <summary>
        ''' series color
        ''' </summary>
        ''' <returns></returns>
        Property Color As String
        ''' <summary>
        ''' a value indicating whether the series is visible
        ''' </summary>
        ''' <returns></returns>
        Property IsVisible As Boolean

    End Interface

End Namespace
