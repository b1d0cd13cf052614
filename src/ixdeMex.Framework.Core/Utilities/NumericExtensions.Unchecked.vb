' Truncates a Long to an Integer without an overflow check by writing it into a structure whose
' Integer field overlays the Long's first four bytes.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Utilities
    Public Module NumericExtensions
        <Extension>
        Public Function ToUncheckedInteger(value As Long) As Integer
            Dim c As New Caster With {
               .LongValue = value
                }
            Return c.IntValue
        End Function

        ''' <summary>
        ''' On little-endian hardware those four bytes are the low 32 bits, so 4294967301
        ''' (&amp;H100000005) gives 5.
        ''' </summary>
        <StructLayout(LayoutKind.Explicit)>
        Private Structure Caster
            <FieldOffset(0)>
            Public LongValue As Long
            <FieldOffset(0)>
            Public IntValue As Integer
        End Structure
    End Module
End Namespace
