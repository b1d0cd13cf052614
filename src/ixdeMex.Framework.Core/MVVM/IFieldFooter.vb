' Lets a field expose a settable footer string for display.
Imports ixdeMex.Framework.Core.MVVM.Binding

Namespace MVVM
Public Interface IFieldFooter

    Property Footer() As String

End Interface
End Namespace
