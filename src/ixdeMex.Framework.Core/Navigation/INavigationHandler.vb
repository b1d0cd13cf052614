Imports System
Imports Microsoft.VisualBasic

Namespace Navigation

    ''' <summary>
    ''' represents an application component capable of handling navigation requests
    ''' </summary>
    Public Interface INavigationHandler

        ''' <summary>
        ''' returns True if the handler can handle a navigation request
        ''' </summary>
        ''' <param name="request">navigation request</param>
        ''' <returns></returns>
        Function CanHandleNavigationRequest(request As NavigationRequest) As Boolean

        ''' <summary>
        ''' handles a navigation request
        ''' </summary>
        ''' <param name="request">navigation request</param>
        Sub HandleNavigationRequest(request As NavigationRequest)

    End Interface

End Namespace
