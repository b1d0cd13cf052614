' Groups a base type with a list of derived types and an optional XmlSerializer, initially
' Nothing.
Option Explicit On

Imports System.Xml.Serialization

Namespace CGCFv2
    Public Class GenericSerExtension
        Public Property BaseObjectType As Type
        Public Property DerivedObjects As New List(Of Type)
        Public Property SerializerInstance As XmlSerializer = Nothing
    End Class
End Namespace
