Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents a title of a page, a dialog etc
    ''' </summary>
    Public Interface ITitle
        ''' <summary>
        ''' gets current title
        ''' </summary>
        ReadOnly Property Title As String
    End Interface

End Namespace
