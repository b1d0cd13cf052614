' Declares the NMEAChecksum class, which holds no members.
Namespace Core.NMEA
Public Class NMEAChecksum

End Class
End Namespace
