' Reads the attribute of type T placed on an enum value's field, or Nothing when that field has
' none.
Namespace Utilities
    Public Module EnumExtensions

        <Runtime.CompilerServices.Extension>
        Public Function GetAttribute(Of T As Attribute)(enumValue As [Enum]) As T
            Return DirectCast(Attribute.GetCustomAttribute(enumValue.GetType.GetMember(enumValue.ToString())(0), GetType(T), False), T)
        End Function
    End Module
End Namespace
