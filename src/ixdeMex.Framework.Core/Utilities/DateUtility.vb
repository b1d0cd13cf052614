' Compares two dates for near-equality, treating differences under one millisecond or one second
' as equal.
Imports System.Math

Namespace Utilities

Public NotInheritable Class DateUtility

    Public Shared Function TotalMillisecondsEqual(d1 As Date, d2 As Date) As Boolean
        Dim diff As Double = Abs((d1 - d2).TotalMilliseconds)
        Return (diff < 1.0)
    End Function

    Public Shared Function TotalSecondsEqual(d1 As Date, d2 As Date) As Boolean
        Dim difference As Double = Abs((d1 - d2).TotalSeconds)
        ' A 999 ms gap passes; exactly one second fails.
        Return difference < 1.0
    End Function

End Class

End Namespace
