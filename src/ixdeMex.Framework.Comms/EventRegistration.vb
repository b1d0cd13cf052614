''' <summary>
''' Base for event registrations, requiring subclasses to define equality.
''' </summary>
Public MustInherit Class EventRegistration
    Implements IEventRegistration

    Public MustOverride Overloads Function Equals(ByVal other As IEventRegistration) As Boolean Implements IEquatable(Of IEventRegistration).Equals

End Class
