Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents a name 
    ''' </summary>
    Public Interface IName

        ''' <summary>
        ''' the name of this object
        ''' </summary>
        ReadOnly Property Name As String

    End Interface

End Namespace
