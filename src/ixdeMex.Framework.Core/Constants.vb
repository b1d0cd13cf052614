''' <summary>
''' Holds shared numeric constants; the private constructor and NotInheritable stop instances and
''' derived classes.
''' </summary>
Public NotInheritable Class Constants
    Public Const Epsilon As Double = 1.11022302462516E-16
    ''' <summary>
    ''' Single-precision factor. Example: 180 × 0.01745329 ≈ 3.141592.
    ''' </summary>
    Public Const DegreesToRadians As Single = 0.01745329F

    Private Sub New()

    End Sub
End Class
