Imports System.Xml
Imports System.IO
Imports System.Xml.Serialization


''' <summary>
''' The XML Payload Serializer handles converstion of variables to and from a payload to transmit.  Since XML is used, this
''' payload serializer is inherently slow and prone to memory issues when serializing/deserializing large amounts of data.
''' As a result, this payload serializer should be considered a legacy serializations for simple data interchange.
''' </summary>
Public Class LegacyXMLPayloadSerializer
    Implements IPayloadSerializer

    ''' <summary>
    ''' One entry per generic response type of a base type, listing generic response types of
    ''' its subclasses.
    ''' </summary>
    Private ReadOnly _DerivedGenericMaps As New List(Of GenericSerExtension)

    Public Sub New(payloadTypes As IPayloadTypes)
        If (payloadTypes Is Nothing) Then Throw New ArgumentNullException(NameOf(payloadTypes))

        'Determine the available types and base types of the generic response 
        Me.BuildDerivedGenericMap(payloadTypes.GetAllTypes(), payloadTypes.GetBaseTypes())

    End Sub

    ''' <summary>
    ''' Every available type is checked against every base type. Example: if Derived inherits
    ''' Base, the entry for CALVIZOResponseObject(Of Base) gets CALVIZOResponseObject(Of
    ''' Derived).
    ''' </summary>
    Private Sub BuildDerivedGenericMap(availableTypes As IEnumerable(Of Type), baseTypes As IEnumerable(Of Type))
        For Each derivedType In availableTypes
            For Each baseType In baseTypes
                'if message type is subclass of any types, then make sure we generate a generic of the base and client rturn type and add as an extension
                If derivedType.IsSubclassOf(baseType) Then
                    Dim baseGenericType = GetType(CALVIZOResponseObject(Of )).MakeGenericType(baseType)
                    Dim clientGenericType = GetType(CALVIZOResponseObject(Of )).MakeGenericType(derivedType)
                    ' Types are matched by FullName, so a base or derived generic is recorded
                    ' only once.
                    Dim existingGenericSerExtension = (From x In Me._DerivedGenericMaps Where x.BaseObjectType.FullName = baseGenericType.FullName).FirstOrDefault
                    If (existingGenericSerExtension Is Nothing) Then
                        Dim newGenericSerExtension As New GenericSerExtension
                        newGenericSerExtension.BaseObjectType = baseGenericType
                        newGenericSerExtension.DerivedObjects.Add(clientGenericType)
                        Me._DerivedGenericMaps.Add(newGenericSerExtension)
                    Else
                        If Not existingGenericSerExtension.DerivedObjects.Any(Function(x) x.FullName = clientGenericType.FullName) Then
                            existingGenericSerExtension.DerivedObjects.Add(clientGenericType)
                        End If
                    End If

                End If
            Next
        Next
    End Sub

    Public Function Serialize(target As Object) As String Implements IPayloadSerializer.Serialize
        ' A Nothing target throws a NullReferenceException here.
        Dim targetType = target.GetType
        ' Only the runtime type is given, so mapped derived types are not passed to this
        ' serializer.
        Dim serializer As XmlSerializer = New XmlSerializer(targetType)
        Using sw As StringWriter = New StringWriter()
            serializer.Serialize(sw, target)
            Return sw.ToString()
        End Using
    End Function

    Public Function Deserialize(target As String, targetType As Type) As Object Implements IPayloadSerializer.Deserialize
        Using sr As StringReader = New StringReader(target)
            Dim serializer As XmlSerializer = Nothing
            ' Only generic response types of base types have entries; any other type falls
            ' through to a plain serializer.
            Dim existingSerExtension = (From x In Me._DerivedGenericMaps Where x.BaseObjectType.FullName = targetType.FullName).FirstOrDefault
            If existingSerExtension IsNot Nothing AndAlso existingSerExtension.SerializerInstance IsNot Nothing Then
                'If a serializer instance is already set, reuse it
                serializer = existingSerExtension.SerializerInstance
            ElseIf existingSerExtension IsNot Nothing AndAlso existingSerExtension.SerializerInstance Is Nothing Then
                'If no serializer instance is set and existing extension exist, use multiple
                Dim derivedTypes As New List(Of Type)
                ' Derived types from every entry are added, not only those of the matched
                ' entry.
                For Each ext In Me._DerivedGenericMaps
                    derivedTypes.AddRange(ext.DerivedObjects)
                Next
                serializer = New XmlSerializer(targetType, derivedTypes.ToArray)
                ' The XmlSerializer constructor taking extra types is not cached by the
                ' framework and generates a new assembly each time, so the instance is kept
                ' for reuse.
                existingSerExtension.SerializerInstance = serializer
            Else
                serializer = New XmlSerializer(targetType)
            End If

            Return serializer.Deserialize(sr)
        End Using
    End Function


    ''' <summary>
    ''' Per generic base response type: its derived generic types and the serializer built for
    ''' them.
    ''' </summary>
    Private Class GenericSerExtension

        Public Property BaseObjectType As Type
        Public Property DerivedObjects As New List(Of Type)
        Public Property SerializerInstance As XmlSerializer = Nothing

    End Class


End Class
