''' <summary>
''' Named dictionary mapping a Type key to its registered request and handler type pair.
''' </summary>
Public Class RequestToHandlerMap
    Inherits Dictionary(Of Type, RequestHandlerInfo)
End Class
