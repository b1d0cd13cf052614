' Immutable value pairing an entity with the number of its batch, set once through the constructor
' and read through two properties. A default instance carries batch 0 and the default TEntity.
Namespace Data

Public Structure EntityBatch(Of TEntity)

#Region "PrivateFields"

    Private _BatchNumber As Integer
    Private _Entity As TEntity

#End Region

#Region "Constructor"

    Public Sub New(batchNumber As Integer, entity As TEntity)
        _BatchNumber = batchNumber
        _Entity = entity
    End Sub

#End Region

#Region "PublicProperties"

    Public ReadOnly Property BatchNumber() As Integer
        Get
            Return _BatchNumber
        End Get
    End Property

    Public ReadOnly Property Entity As TEntity
        Get
            Return _Entity
        End Get
    End Property

#End Region

End Structure

End Namespace
