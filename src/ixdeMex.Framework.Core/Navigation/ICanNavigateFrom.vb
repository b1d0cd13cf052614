Imports System
Imports System.Threading.Tasks

Namespace Navigation

    ''' <summary>
    ''' represent an object able to decide if the navigation can occur
    ''' </summary>
    Public Interface ICanNavigateFrom

        ''' <summary>
        ''' returns a task defining if the navagation from the current object can occur
        ''' </summary>
        Function CanNavigateFromAsync() As Task(Of Boolean)

    End Interface

End Namespace
