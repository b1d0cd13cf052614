' The four hemispheres by compass direction: north, south, east and west.
Imports System

Namespace Data

    Public Enum Hemisphere
        North
        South
        East
        West
    End Enum

End Namespace
