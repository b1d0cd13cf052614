Imports System.Xml.Serialization

''' <summary>
''' DerivedObjects starts as an empty list; SerializerInstance stays Nothing until a built
''' serializer is assigned for reuse.
''' </summary>
Public Class GenericSerExtension
    '''<summary>
    ''' This is the base type that the object will be
    ''' </summary>
    Public Property BaseObjectType As Type
    '''<summary>
    ''' Drived objects that need to be serialized into the xml
    ''' </summary>
    Public Property DerivedObjects As New List(Of Type)

    '''<summary>
    ''' An instance of the serializer, once created, it can be feed into the Serialize 
    ''' routine as it knows how to serialize the object
    ''' </summary>
    Public Property SerializerInstance As XmlSerializer = Nothing

    Public Sub New()

    End Sub
End Class
