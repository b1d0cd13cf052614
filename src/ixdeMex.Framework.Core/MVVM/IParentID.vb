Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents an object that has a parent identified by its unique ID
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IParentID


        ''' <summary>
        ''' gets a unique identifier of a parent of this object
        ''' </summary>
        ReadOnly Property ParentID As Long

    End Interface

End Namespace
