''' <summary>
''' Holds one pending remote call for CALVIZOClientBase, matched to a reply by TransactionID and
''' FunctionName. A reply sets StateObject or RPCException and then signals ResetEvent, which wakes
''' the waiting caller. StateObject starts as a new object, not Nothing.
''' </summary>
Public Class RPCInfo
#Region " Properites "
    Public Property FunctionName As String
    Public Property TransactionID As Int64
    Public Property ResetEvent As Threading.AutoResetEvent = New Threading.AutoResetEvent(False)
    Public Property StateObject As Object = New Object
    Public Property RPCException As Exception
#End Region

#Region " Constructor "
    Public Sub New(ByVal NewCallingFunctionName As String, ByVal NewTransactionID As Int64)
        FunctionName = NewCallingFunctionName
        TransactionID = NewTransactionID
    End Sub
#End Region

#Region " Clean Up "
    Public Sub Dispose()
        FunctionName = Nothing
        If ResetEvent IsNot Nothing Then ResetEvent.Dispose()
        ResetEvent = Nothing
        StateObject = Nothing
    End Sub
#End Region

End Class
