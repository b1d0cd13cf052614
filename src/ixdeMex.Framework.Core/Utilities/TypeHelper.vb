' Finds a concrete type by its generic argument: it scans the exported types of T's assembly for
' the first non-abstract subclass of T whose inheritance chain contains a generic type whose first
' type argument is the given type. The construct methods build that type with Activator, and the
' factory overload passes the found type to the caller's delegate instead.
Imports System.Reflection

Namespace Utilities
Public Class TypeHelper
    Public Shared Function GetTypeWithGenericArgument(Of T)(genericArgumentType As Type) As Type
        If genericArgumentType Is Nothing Then Return Nothing
        Dim baseType = GetType(T)
        Return baseType.Assembly.GetExportedTypes.Where _
                        (Function(x) Not x.IsAbstract AndAlso x.IsSubclassOf(baseType) AndAlso HasGenericArgument(x, genericArgumentType)).FirstOrDefault
    End Function

    Public Shared Function HasGenericArgument(toCheck As Type, genericArgument As Type) As Boolean
        ' Walks up the base types, stopping at Object, and compares only the first generic
        ' argument at each level.
        While toCheck IsNot Nothing AndAlso toCheck <> GetType(Object)
            If toCheck.IsGenericType AndAlso toCheck.GenericTypeArguments(0) = genericArgument Then
                Return True
            End If
            toCheck = toCheck.BaseType
        End While
        Return False
    End Function

    Public Shared Function ConstructTypeWithGenericArgument(Of T)(genericArgumentType As Type) As T
        Dim type = GetTypeWithGenericArgument(Of T)(genericArgumentType)
        ' With no matching type, or a Nothing argument, the default of T is returned.
        If type Is Nothing Then Return Nothing
        Return CType(Activator.CreateInstance(type), T)
    End Function

    Public Shared Function ConstructTypeWithGenericArgument(Of T)(genericArgumentType As Type, ParamArray args As Object()) As T
        Dim type = GetTypeWithGenericArgument(Of T)(genericArgumentType)
        If type Is Nothing Then Return Nothing
        Return CType(Activator.CreateInstance(type, args), T)
    End Function

    Public Shared Function ConstructTypeWithGenericArgumentFactory(Of T, TOutput)(genericArgumentType As Type, factory As Func(Of Type, TOutput)) As TOutput
        Dim type = GetTypeWithGenericArgument(Of T)(genericArgumentType)
        ' The factory is called even when no type was found and then receives Nothing.
        Return factory.Invoke(type)
    End Function

End Class
End Namespace
