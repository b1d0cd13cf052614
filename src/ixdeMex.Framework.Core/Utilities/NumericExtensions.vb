' Narrows an Int64 to Int32 with CType; ReadOnlyArray masks its hash into that range first.
Imports System.Runtime.CompilerServices

Namespace Utilities
Public Module NumericExtensions
    <Extension()>
    Public Function ToUncheckedInteger(value As Int64) As Int32
        Return CType(value, Int32)
    End Function
End Module

End Namespace
