' Immutable progress report holding a percentage and optional detail text; no range check is made
' on the percentage, so its scale is up to the caller.
Namespace Data
Public Class ProgressPercent
#Region " Constructor "
    Public Sub New(percent As Double, Optional details As String = Nothing)
        Me._Percent = percent
        Me._Details = details
    End Sub
#End Region
    Private _Percent As Double
    Public ReadOnly Property Percent As Double
        Get
            Return Me._Percent
        End Get
    End Property

    Private _Details As String
    Public ReadOnly Property Details As String
        Get
            Return Me._Details
        End Get
    End Property
End Class
End Namespace
