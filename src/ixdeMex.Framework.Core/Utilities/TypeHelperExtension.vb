' Reflection extension methods that check attributes on a type and test whether a type implements
' or inherits an open generic type. The two generic checks search in the same order: implemented
' interfaces first, then the type itself, then its base types.
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Utilities
<HideModuleName()>
Public Module TypeHelperExtension

    <Extension()>
    Function HasAttribute(Of T As Attribute)(type As Type) As Boolean
        ' Only an exact attribute type match counts; an attribute of a derived type is not found.
        Return type.GetTypeInfo.CustomAttributes.Any(Function(x) x.AttributeType Is GetType(T))
    End Function

    <Extension()>
    Function GetAttribute(Of T As Attribute)(type As Type) As T
        Return CType(type.GetTypeInfo.GetCustomAttribute(GetType(T)), T)
    End Function

    <Extension()>
    Public Function IsAssignableToGenericType(givenType As Type, genericType As Type) As Boolean
        Dim interfaceTypes = givenType.GetTypeInfo().ImplementedInterfaces
        For Each it In interfaceTypes
            ' genericType must be an open definition such as GetType(IEnumerable(Of )); for
            ' List(Of Integer) the check succeeds through its interfaces.
            If it.GetTypeInfo().IsGenericType AndAlso it.GetGenericTypeDefinition() Is genericType Then
                Return True
            End If
        Next
        Dim givenTypeInfo = givenType.GetTypeInfo
        If givenTypeInfo.IsGenericType AndAlso givenType.GetGenericTypeDefinition() Is genericType Then
            Return True
        End If
        Dim baseType = givenTypeInfo.BaseType
        If baseType Is Nothing Then Return False

        ' The recursion ends at a type with no base type, where the result is False.
        Return IsAssignableToGenericType(baseType, genericType)
    End Function

    <Extension()>
    Public Function GetGenericParameterType(givenType As Type, genericType As Type) As Type
        Dim interfaceTypes = givenType.GetTypeInfo.ImplementedInterfaces
        For Each it In interfaceTypes
            If it.GetTypeInfo().IsGenericType AndAlso it.GetGenericTypeDefinition() Is genericType Then
                ' A matching interface wins over a matching base class, and only its first type
                ' argument is returned.
                Return it.GenericTypeArguments(0)
            End If
        Next

        Dim currentType = givenType
        While currentType IsNot Nothing
            Dim currentTypeInfo = currentType.GetTypeInfo()
            If currentTypeInfo.IsGenericType AndAlso currentType.GetGenericTypeDefinition() Is genericType Then
                Return currentTypeInfo.GenericTypeArguments(0)
            End If

            currentType = currentTypeInfo.BaseType
        End While
        ' Nothing means neither an interface nor any type in the base chain matched.
        Return Nothing
    End Function

End Module
End Namespace
