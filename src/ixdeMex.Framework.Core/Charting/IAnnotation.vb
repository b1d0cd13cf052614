Imports System.ComponentModel

Namespace Charting

    ''' <summary>
    ''' represents an annotation object
    ''' </summary>
    Public Interface IAnnotation
        Inherits INotifyPropertyChanged
        ''' <summary>
        ''' the title of the annotation
        ''' </summary>
        ''' <returns></returns>
        Property Title As String
        ''' <summary>
        ''' the line color of the annoation
        ''' </summary>
        ''' <returns></returns>
        Property Color As String
        ''' <summary>
        ''' a value indicating whether the annotation is visible
        ''' </summary>
        ''' <returns></returns>
        Property IsVisible As Boolean
    End Interface

End Namespace
