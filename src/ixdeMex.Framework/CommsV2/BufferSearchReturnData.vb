Namespace CommsV2
Public Class BufferSearchReturnData
    Public Property FoundStrings As List(Of Byte())
    Public Property RemainingBuffer As List(Of Byte)

    ''' <summary>
    ''' Both lists start empty rather than Nothing, so callers can add items or read Count right
    ''' away.
    ''' </summary>
    Sub New()
        Me.FoundStrings = New List(Of Byte())
        Me.RemainingBuffer = New List(Of Byte)
    End Sub


End Class
End Namespace
