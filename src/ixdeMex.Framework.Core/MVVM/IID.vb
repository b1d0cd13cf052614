Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents an ID
    ''' </summary>
    Public Interface IID
        ''' <summary>
        ''' identifier of this object
        ''' </summary>
        ReadOnly Property ID As Long
    End Interface

End Namespace
