' Converts payload objects to XML strings and back with XmlSerializer, caching one serializer per
' type. Each base type gets a serializer built with its direct non-generic subclasses, so
' polymorphic values round-trip. Other types get a serializer on first use or through
' PreCreateTypeSerializers.
Imports System.IO
Imports System.Xml.Serialization

Public Class XMLPayloadSerializer
	Implements IPayloadSerializer

	Private _allTypes() As Type
	Private _allDerivedTypes() As Type

	Private ReadOnly _typeSerializerMap As New Concurrent.ConcurrentDictionary(Of Type, Xml.Serialization.XmlSerializer)
	Private ReadOnly _baseTypeDerivedTypesMap As New Dictionary(Of Type, Type())

	Public Sub New(payloadTypes As IPayloadTypes)

		If payloadTypes Is Nothing Then Throw New ArgumentNullException(NameOf(payloadTypes))

		GenerateTypeMap(payloadTypes)

	End Sub

	Private Sub GenerateTypeMap(payloadTypes As IPayloadTypes)

		' Generic and Exception-derived types are left out of both the derived-type lists and
		' _allTypes.
		Dim allNonGenericTypes = payloadTypes.GetAllTypes.Where(Function(target) Not target.IsGenericType AndAlso Not GetType(Exception).IsAssignableFrom(target)).ToList
		Dim allDerivedTypes As New List(Of Type)

		For Each baseType In payloadTypes.GetBaseTypes()

			' Only direct subclasses count: if Dog inherits Animal and Puppy inherits Dog, base
			' Animal gets Dog but not Puppy.
			Dim derivedTypes = allNonGenericTypes.Where(Function(x) x.BaseType Is baseType).ToArray

			_typeSerializerMap(baseType) = New XmlSerializer(baseType, derivedTypes)
			_baseTypeDerivedTypesMap(baseType) = derivedTypes

			' Base types are dropped so that PreCreateTypeSerializers never overwrites their
			' polymorphic serializer with a plain one.
			allNonGenericTypes.Remove(baseType)
			allDerivedTypes.AddRange(derivedTypes)

		Next

		_allTypes = allNonGenericTypes.ToArray
		_allDerivedTypes = allDerivedTypes.ToArray

	End Sub

	Private Function GetSerializer(targetType As Type) As Xml.Serialization.XmlSerializer

		Dim result As Xml.Serialization.XmlSerializer = Nothing

		If Not _typeSerializerMap.TryGetValue(targetType, result) Then
			' On a cache miss a serializer is created and stored; if another thread stored one
			' first, the update delegate keeps and returns that one.
			_typeSerializerMap.AddOrUpdate(targetType, Function(x)
														   result = Me.CreateSerializer(x)
														   Return result
													   End Function, Function(x, existing)
																		 result = existing
																		 Return existing
																	 End Function)
		End If

		Return result

	End Function

	Private Function CreateSerializer(targetType As Type) As XmlSerializer

		Dim genericDerivedTypes() As Type = Nothing

		If targetType.IsGenericType Then
			targetType.GetGenericArguments()
			For Each arg In targetType.GetGenericArguments()

				Dim dTypes() As Type = Nothing
				' Any argument that is a known base type, as in List(Of Animal), switches to every
				' collected derived type, not only Animal's subclasses.
				If _baseTypeDerivedTypesMap.TryGetValue(arg, dTypes) Then
					genericDerivedTypes = _allDerivedTypes
				End If

			Next
		End If

		If genericDerivedTypes Is Nothing Then

			Return New XmlSerializer(targetType)
		Else
			Return New XmlSerializer(targetType, genericDerivedTypes)
		End If

	End Function

	Public Sub PreCreateTypeSerializers(usingPregeneratedXMLLibraries As Boolean)

		If usingPregeneratedXMLLibraries Then
			For Each t In _allTypes
				_typeSerializerMap(t) = New XmlSerializer(t)
			Next
		Else
			' FromTypes builds serializers for the whole array in one call and returns them in the
			' same order, which the index pairing below relies on.
			Dim serializers = XmlSerializer.FromTypes(_allTypes)
			For i = 0 To _allTypes.Length - 1
				Dim t = _allTypes(i)
				Dim s = serializers(i)
				_typeSerializerMap(t) = s
			Next
		End If

	End Sub

	Public Function Serialize(target As Object) As String Implements IPayloadSerializer.Serialize

		Dim serializer = GetSerializer(target.GetType)

		Using strWriter As New StringWriter
			serializer.Serialize(strWriter, target)
			Return strWriter.ToString
		End Using

	End Function

	Public Function Deserialize(target As String, targetType As Type) As Object Implements IPayloadSerializer.Deserialize

		Using strReader As New StringReader(target)
			Return GetSerializer(targetType).Deserialize(strReader)
		End Using

	End Function

End Class
