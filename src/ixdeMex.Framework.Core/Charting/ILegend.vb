Imports System.ComponentModel

Namespace Charting

    ''' <summary>
    ''' represents a legend
    ''' </summary>
    Public Interface ILegend
        Inherits INotifyPropertyChanged
        ''' <summary>
        ''' legend title
        ''' </summary>
        ''' <returns></returns>
        Property Heading As String
        ''' <summary>
        ''' legend subtitle
        ''' </summary>
        ''' <returns></returns>
        Property SubHeading As String
        ''' <summary>
        ''' legend description
        ''' </summary>
        ''' <returns></returns>
        Property Description As String
    End Interface

End Namespace
