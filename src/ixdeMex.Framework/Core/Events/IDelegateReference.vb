Imports System

Namespace Core.Events
    ''' <summary>
    ''' A reference to an object method.
    ''' </summary>
    ''' <remarks>
    ''' Delegate references to instance methods don't by themselves create a hard reference to the object hosting the instance method. This is to avoid leaks due to the publish/subscribe pattern.
    ''' However if the method itself keeps a hard reference, as in the case of anonymous methods or Lamba expressions, there will be a hard reference to the hosting object.
    ''' </remarks>
    Public Interface IDelegateReference
        ''' <summary>
        ''' Gets the referenced target.
        ''' </summary>
        ''' <value>Target or <see langword="null"/> if Target was garbage collected.</value>
        ReadOnly Property Target() As [Delegate]
    End Interface
End Namespace
