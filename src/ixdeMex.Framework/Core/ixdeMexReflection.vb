Namespace Core
''' <summary>
''' Declares a public class that has no fields, properties or methods.
''' </summary>
Public Class ixdeMexReflection

End Class
End Namespace
