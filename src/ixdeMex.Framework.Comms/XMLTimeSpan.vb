' Wraps a TimeSpan so XML serialization writes it as whole milliseconds in element text, with
' implicit conversions to and from TimeSpan and nullable TimeSpan.
Imports System.Xml.Serialization

Public Class XMLTimeSpan

    Private _Value As TimeSpan = TimeSpan.Zero

    Public Sub New()
    End Sub

    Public Sub New(source As TimeSpan)
        Me._Value = source
    End Sub

    Public Shared Widening Operator CType(source As XMLTimeSpan) As TimeSpan?

        If source Is Nothing Then Return Nothing

        Return source._Value

    End Operator

    Public Shared Widening Operator CType(source As XMLTimeSpan) As TimeSpan

        ' A Nothing wrapper yields TimeSpan.Zero.
        If source IsNot Nothing Then Return source._Value Else Return Nothing

    End Operator

    Public Shared Widening Operator CType(source As TimeSpan?) As XMLTimeSpan

        If Not source.HasValue Then Return Nothing

        Return New XMLTimeSpan(source.Value)

    End Operator

    Public Shared Widening Operator CType(source As TimeSpan) As XMLTimeSpan

        ' TimeSpan.Zero compares equal to Nothing here, so zero becomes a Nothing wrapper.
        If source <> Nothing Then Return New XMLTimeSpan(source) Else Return Nothing

    End Operator

    <XmlText()>
    Public Property [Default]() As Long
        Get
            ' The division is done in Double and then rounded by CLng, so 15,000 ticks (1.5 ms)
            ' gives 2.
            Return CLng(Me._Value.Ticks / TimeSpan.TicksPerMillisecond)
        End Get
        Set(value As Long)
            Me._Value = New TimeSpan(value * TimeSpan.TicksPerMillisecond)
        End Set
    End Property

End Class
