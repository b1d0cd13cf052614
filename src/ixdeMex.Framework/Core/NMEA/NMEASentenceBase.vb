' Declares the common return type of NMEAParser.ParseNMEA, which NMEAGGASentence extends.
Namespace Core.NMEA
Public Class NMEASentenceBase

End Class
End Namespace
