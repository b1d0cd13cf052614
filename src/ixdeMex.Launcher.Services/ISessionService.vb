' Holds a current Session with synchronous load, create, reload and delete, plus both sync and
' async update.
Namespace ixdeMex.Launcher.Services

  Public Interface ISessionService

    ReadOnly Property CurrentSession As Session

    Function Load(id As Long) As Session

    Sub Update()

    Function UpdateAsync() As Task

    Sub Create(session As Session)

    Function Reload() As Session

    Sub Delete()

  End Interface

End Namespace
