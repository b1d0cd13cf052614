Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents a provider of views
    ''' </summary>
    Public Interface IViewProvider

        ''' <summary>
        ''' returns a view based on its view model and an optional context
        ''' </summary>
        ''' <param name="viewModel">view model</param>
        ''' <param name="context">optional context</param>
        ''' <returns>view</returns>
        Function GetView(viewModel As Object,
                         Optional context As String = Nothing) As Object

    End Interface


End Namespace
