Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents an object that can be updated with an input model
    ''' </summary>
    Public Interface IUpdatableModel(Of T)
        ''' <summary>
        ''' Applies the values of the given model to this object.
        ''' </summary>
        Sub Update(model As T)
    End Interface

End Namespace
