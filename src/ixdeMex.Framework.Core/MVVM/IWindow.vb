Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents a framework window
    ''' </summary>
    Public Interface IWindow
        Inherits IPage

        ''' <summary>
        ''' defines if the window is visible
        ''' </summary>
        ''' <returns></returns>
        Property IsVisible As Boolean


    End Interface


End Namespace
