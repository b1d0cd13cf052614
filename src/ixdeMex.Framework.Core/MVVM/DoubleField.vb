Namespace MVVM
''' <summary>
''' A form field holding a number. A class of its own so that a view can be bound to it by type.
''' </summary>
Public Class DoubleField
    Inherits Field(Of Double)
End Class
End Namespace
