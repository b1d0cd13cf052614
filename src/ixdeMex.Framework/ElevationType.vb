''' <summary>
''' Enumerates elevation kinds with explicit values; Unknown is zero and therefore the default.
''' </summary>
Public Enum ElevationType
  Unknown = 0
  Ellipsoidal = 1
  Orthometric = 2
End Enum
