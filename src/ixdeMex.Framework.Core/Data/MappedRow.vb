' Pairs a line number with either a mapped entity or a mapped header; whichever constructor is
' used leaves the other value at its type's default.
Namespace Data
Public Structure MappedRow(Of TEntity, THeader)

    Public Sub New(lineNumber As Integer, entity As TEntity)
        Me._LineNumber = lineNumber
        Me._Entity = entity
    End Sub

    Public Sub New(lineNumber As Integer, header As THeader)
        Me._LineNumber = lineNumber
        Me._Header = header
    End Sub

    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer
        Get
            Return Me._LineNumber
        End Get
    End Property

    ''' <summary>
    ''' Stays at its default, Nothing for reference types, when the header constructor was used.
    ''' </summary>
    Private _Entity As TEntity
    Public ReadOnly Property Entity As TEntity
        Get
            Return Me._Entity
        End Get
    End Property

    Private _Header As THeader
    Public ReadOnly Property Header As THeader
        Get
            Return Me._Header
        End Get
    End Property
End Structure

End Namespace
