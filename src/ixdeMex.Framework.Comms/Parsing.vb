''' <summary>
''' Declares a delegate type that searches a byte list and returns BufferSearchReturnData.
''' </summary>
Public Interface Parsing
    Delegate Function CustomSencenceSearch(ByVal ByteBuffer As List(Of Byte)) As BufferSearchReturnData
End Interface
