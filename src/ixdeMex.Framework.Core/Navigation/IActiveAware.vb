' Exposes an active flag and an event raised when that flag changes.
Namespace Navigation
Public Interface IActiveAware

    Property IsActive As Boolean


    Event IsActiveChanged As EventHandler
End Interface
End Namespace
