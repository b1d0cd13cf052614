Imports System
Imports System.Threading.Tasks

Namespace Navigation

    ''' <summary>
    ''' defines navigation target for a page
    ''' </summary>
    Public Interface INavigateTo(Of TParam, TResult)

        ''' <summary>
        ''' navigates to a page
        ''' </summary>
        ''' <param name="parameter">input parameter</param>
        Function OnNavigate(parameter As TParam) As Task

        ''' <summary>
        ''' returns a result of the navigation operation
        ''' </summary>
        ''' <returns></returns>
        Function GetResultAsync() As Task(Of TResult)


    End Interface

    ''' <summary>
    ''' defines navigation target for a page
    ''' </summary>
    Public Interface INavigateTo(Of TParam)

        ''' <summary>
        ''' navigates to a page
        ''' </summary>
        ''' <param name="parameter">input parameter</param>
        Function OnNavigate(parameter As TParam) As Task

    End Interface

    ''' <summary>
    ''' defines an object that can handle a parameter-less navigation request
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface INavigateTo

        ''' <summary>
        ''' handles a navigation request
        ''' </summary>
        Function OnNavigate() As Task

    End Interface

End Namespace
