' Concrete XY axis annotation that adds no members of its own.
Namespace Charting

    Public Class LineAnnotation
        Inherits XYAxisAnnotation
        Implements ILineAnnotation

    End Class

End Namespace
