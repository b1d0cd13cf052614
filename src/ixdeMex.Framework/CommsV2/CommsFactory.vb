Namespace CommsV2
''' <summary>
''' Declares no members, so instances have only the implicit public parameterless constructor and
''' inherited Object members.
''' </summary>
Public Class CommsFactory

End Class
End Namespace
