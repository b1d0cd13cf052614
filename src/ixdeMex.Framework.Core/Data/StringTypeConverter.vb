' Shortcut factory that wraps a lambda as a DelegateTypeConverter, which rejects a Nothing method.
Namespace Data
Public Class StringTypeConverter

    Public Shared Function Create(Of T)(method As System.Func(Of String, T)) As DelegateTypeConverter(Of T)
        Return New DelegateTypeConverter(Of T)(method)
    End Function

End Class
End Namespace
