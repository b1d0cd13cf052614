' Navigation contracts: a router that receives a target instance and an untyped parameter array,
' and targets whose OnNavigate takes three, four or five typed parameters. Every method returns a
' Task, so callers await the navigation instead of assuming it finished on return.
Imports System.Threading.Tasks

Namespace Navigation

    Public Interface INavigationRouter
        Function RouteAsync(targetInstance As Object, parameters() As Object) As Task
    End Interface

    Public Interface INavigateTo(Of TParam1, TParam2, TParam3)
        Function OnNavigate(parameter1 As TParam1, parameter2 As TParam2, parameter3 As TParam3) As Task
    End Interface

    Public Interface INavigateTo(Of TParam1, TParam2, TParam3, TParam4)
        Function OnNavigate(parameter1 As TParam1, parameter2 As TParam2, parameter3 As TParam3, paramater4 As TParam4) As Task
    End Interface

    Public Interface INavigateTo(Of TParam1, TParam2, TParam3, TParam4, TParam5)
        Function OnNavigate(parameter1 As TParam1, parameter2 As TParam2, parameter3 As TParam3, paramater4 As TParam4, parameter5 As TParam5) As Task
    End Interface

End Namespace
