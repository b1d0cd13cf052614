' Four item action styles: confirm, confirm with warning, save and delete.
Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    Public Enum ItemActionStyle
        Confirm
        ConfirmWarning
        Save
        Delete
    End Enum

End Namespace
