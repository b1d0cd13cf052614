' Controls one window: its state, its position and size as doubles, and show, hide and close.
Namespace ixdeMex.Launcher.Services

  Public Interface IWindowService

    Property State As WindowState

    Property Left As Double

    Property Top As Double

    Property Width As Double

    Property Height As Double

    Sub Show()

    Sub Hide()

    Sub Close()

  End Interface

End Namespace
