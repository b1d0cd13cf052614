' Narrows a Long to an Integer by overlapping both fields at offset 0, with no overflow check.
Imports System.Runtime.InteropServices

Module NumericExtensions
<StructLayoutAttribute(LayoutKind.Explicit)> _
Private Structure Caster
    <FieldOffset(0)> Public LongValue As Long
    <FieldOffset(0)> Public IntValue As Integer
End Structure
''' <summary>
''' On little-endian hardware this keeps the low 32 bits, so 4294967297 gives 1.
''' </summary>
Public Function ToUncheckedInteger(ByVal value As Long) As Integer
    Dim local As New Caster
    local.LongValue = value
    Return local.IntValue
End Function
End Module
