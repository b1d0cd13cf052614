' Holds one process-wide IsDisabled flag that any code can set or read, and the private
' constructor prevents creating instances.
Namespace Media
Public NotInheritable Class Animation

#Region "Member Fields"

    Private Shared _IsDisabled As Boolean

#End Region

#Region "Constructors"

    Private Sub New()
    End Sub

#End Region

#Region "Properties"

    Public Shared Property IsDisabled() As Boolean
        Get
            Return _IsDisabled
        End Get
        Set
            _IsDisabled = Value
        End Set
    End Property

#End Region

End Class
End Namespace
