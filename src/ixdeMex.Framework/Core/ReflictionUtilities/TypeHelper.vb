Imports System




Namespace Core.ReflictionUtilities
Public Module TypeHelper

    ''' <summary>
    ''' Checks generic inheritance on type which are generic themself.
    ''' </summary>
    ''' <param name="toCheck">The type the inheritance shall be checked on.</param>
    ''' <param name="generic">The generic class that the inheritance shall be checked against.</param>
    <System.Runtime.CompilerServices.Extension> _
    Public Function IsSubclassOfRawGeneric(toCheck As Type, generic As Type) As Boolean
        ' Walks the base-type chain, including toCheck itself, and stops at Object. Interfaces are
        ' not checked.
        While toCheck IsNot Nothing AndAlso toCheck IsNot GetType(Object)
            ' Compares open definitions, e.g. List(Of Integer) matches GetType(List(Of )).
            Dim cur As Type = If(toCheck.IsGenericType, toCheck.GetGenericTypeDefinition(), toCheck)
            If generic Is cur Then
                Return True
            End If
            toCheck = toCheck.BaseType
        End While
        Return False
    End Function

End Module
End Namespace
