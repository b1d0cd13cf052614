Imports System.Collections.Generic
Namespace Core.Converters
''' <summary>
''' Copies property values between objects whose properties share names.
''' </summary>
Public Module TypeConverter

    ''' <summary>
    ''' Converts between two types.
    ''' </summary>
    ''' <typeparam name="TSource">The source type.</typeparam>
    ''' <typeparam name="TDestination">The destination type.</typeparam>
    ''' <param name="source">The object to convert from.</param>
    ''' <returns>An instance of destination type with mapped data from source.</returns>
    Public Function Convert(Of TSource, TDestination As New)(source As TSource) As TDestination
        'Create an instance for the result
        Dim result As New TDestination()
        'Get properties collection of the destination object
        Dim destProperties As Reflection.PropertyInfo() = GetType(TDestination).GetProperties()
        'Loop through source properties
        Process(GetType(TSource).GetProperties(), destProperties, source, result)
        'Return the destination object
        Return result
    End Function

    ''' <summary>
    ''' Converts between two collection types.
    ''' </summary>
    ''' <typeparam name="TSource">The source type.</typeparam>
    ''' <typeparam name="TDestination">The destination type.</typeparam>
    ''' <param name="sourceCollection">The collection object to convert from.</param>
    ''' <returns>An instance of destination type with mapped data from source.</returns>
    Public Function ConvertCollection(Of TSource As ICollection, TDestination As ICollection)(sourceCollection As TSource) As TDestination
        ' TDestination must have a public parameterless constructor and a generic argument giving
        ' the element type.
        Dim destinationType = GetType(TDestination)
        Dim destinationCollection As ICollection = CType(Activator.CreateInstance(destinationType), ICollection)
        ProcessCollection(sourceCollection, destinationCollection, destinationType)
        Return CType(destinationCollection, TDestination)
    End Function

    ''' <summary>
    ''' Converts between two types.
    ''' </summary>
    ''' <param name="source">The object to convert from.</param>
    ''' <param name="destinationType">The destination type.</param>
    ''' <returns>An instance of destination type with mapped data from source.</returns>
    Public Function Convert(source As Object, destinationType As Type) As Object
        'Create an instance for the result
        Dim sourceObjectType = source.[GetType]()
        ' Throws if destinationType has no public parameterless constructor.
        Dim result As Object = Activator.CreateInstance(destinationType)
        'Get properties collections of the types
        Dim destProperties = destinationType.GetProperties()
        'Loop through source properties
        Process(sourceObjectType.GetProperties(), destProperties, source, result)
        'Return the destination object
        Return result
    End Function

    ''' <summary>
    ''' Converts between two collection types.
    ''' </summary>
    ''' <param name="sourceCollection">The collection object to convert from.</param>
    ''' <param name="destinationType">The destination type.</param>
    ''' <returns>An instance of destination type with mapped data from source.</returns>
    Public Function ConvertCollection(sourceCollection As ICollection, destinationType As Type) As ICollection
        Dim destinationCollection = CType(Activator.CreateInstance(destinationType), ICollection)
        ProcessCollection(sourceCollection, destinationCollection, destinationType)
        Return destinationCollection
    End Function

    ''' <summary>
    ''' Processes two types.
    ''' </summary>
    ''' <param name="sourceProperties">The source type properties collection.</param>
    ''' <param name="destinationProperties">The destination type properties collection.</param>
    ''' <param name="source">The object to convert from.</param>
    ''' <param name="destination">The object to convert to.</param>
    Private Sub Process(sourceProperties As Reflection.PropertyInfo(), destinationProperties As Reflection.PropertyInfo(), source As Object, destination As Object)
        'Loop through source properties
        For Each sourceProperty As Reflection.PropertyInfo In sourceProperties
            'Does the property exists in the destination object?
            Dim destinationProperty As Reflection.PropertyInfo = destinationProperties.Where(Function(p) p.Name = sourceProperty.Name).FirstOrDefault()

            'If found
            If destinationProperty IsNot Nothing Then
                'Get the value of source property
                Dim value As Object = sourceProperty.GetValue(source, Nothing)

                ' A Nothing value is not a collection and is copied as Nothing. Strings are copied
                ' directly, and so are collections going to an array or interface property of a
                ' generic collection type, as those types cannot be created here.
                If IsCollection(value) AndAlso Not ((destinationProperty.PropertyType.IsArray OrElse destinationProperty.PropertyType.IsInterface) AndAlso ImplementsGenericInterface(destinationProperty.PropertyType, GetType(ICollection(Of )))) Then
                    'Check for ICollection<> interface
                    Dim collectionTypeInterface As Type = GetType(ICollection(Of ))
                    'Check for implementing ICollection<> interface
                    If ImplementsGenericInterface(destinationProperty.PropertyType, collectionTypeInterface) Then
                        'Dynamic instantiation
                        Dim destinationCollection = CType(Activator.CreateInstance(destinationProperty.PropertyType), ICollection)
                        ProcessCollection(CType(sourceProperty.GetValue(source, Nothing), ICollection), destinationCollection, destinationProperty.PropertyType)
                        destinationProperty.SetValue(destination, destinationCollection, Nothing)
                    End If
                Else
                    'Set value to the destination property
                    destinationProperty.SetValue(destination, value, Nothing)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Processes two collections types.
    ''' </summary>
    ''' <param name="sourceCollection">The source collection object.</param>
    ''' <param name="destinationCollection">The destination collection object.</param>
    ''' <param name="destinationType">The destination collection type.</param>
    Private Sub ProcessCollection(sourceCollection As ICollection, destinationCollection As ICollection, destinationType As Type)
        ' Add is looked up by name on the destination type.
        Dim addMethod As Reflection.MethodInfo = destinationType.GetMethod("Add")

        For Each sourceObject As Object In sourceCollection
            ' The element type is the first generic argument, e.g. List(Of B) gives B. Primitive and
            ' String elements are copied directly; other elements are converted through Convert, so
            ' B needs a parameterless constructor.
            Dim elementType As Type = destinationType.GetGenericArguments().First()
            Dim convertedObject As Object = sourceObject
            If Not (elementType.IsPrimitive OrElse elementType Is GetType(String)) Then
                convertedObject = Convert(sourceObject, elementType)
            End If
            addMethod.Invoke(destinationCollection, New Object() {convertedObject})
        Next
    End Sub

    Private Function IsCollection(obj As Object) As Boolean
        Return TypeOf obj Is ICollection
    End Function

    <Runtime.CompilerServices.Extension> _
    Public Function ImplementsGenericInterface(sourceType As Type, interfaceType As Type) As Boolean
        ' Compares open definitions, e.g. List(Of Integer) matches GetType(ICollection(Of )).
        Return sourceType.GetInterfaces().Where(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is interfaceType).Select(Function(i) i).Count > 0
    End Function

End Module
End Namespace
