Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' allows a nesting of a given page in a parent page
    ''' </summary>
    Public Interface IHasParentPage
        ''' <summary>
        ''' the parent page containing this object
        ''' </summary>
        ''' <returns></returns>
        Property Parent As IPage

    End Interface

End Namespace
