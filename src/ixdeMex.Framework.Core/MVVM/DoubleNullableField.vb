Namespace MVVM
''' <summary>
''' A form field holding a number that may be left empty. A class of its own so that a view can be
''' bound to it by type.
''' </summary>
Public Class DoubleNullableField
    Inherits Field(Of Double?)
End Class
End Namespace
