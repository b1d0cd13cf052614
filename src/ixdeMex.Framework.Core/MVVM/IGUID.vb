Imports System

Namespace MVVM

    ''' <summary>
    ''' represents a unique ID
    ''' </summary>
    Public Interface IGUID

        ''' <summary>
        ''' a unique ID of this object
        ''' </summary>
        ReadOnly Property GUID As String

    End Interface

End Namespace
