Imports System.Collections.Concurrent
Imports System.Reflection

Public Class PayloadTypes
    Implements IPayloadTypes

    ''' <summary>
    ''' Keyed by type full name, so a later type with the same full name replaces the earlier entry;
    ''' GetTypeFromName also caches resolved generics here.
    ''' </summary>
    Private ReadOnly _TypeMap As ConcurrentDictionary(Of String, Type)
    Private ReadOnly _BaseTypes As HashSet(Of Type)

    Private Shared ReadOnly _CurrentAssembly As Reflection.Assembly = GetType(PayloadTypes).Assembly

    Public Sub New()
        Me._TypeMap = New ConcurrentDictionary(Of String, Type)
        Me._BaseTypes = New HashSet(Of Type)
    End Sub

    Public Function AddAssembly(ByVal assembly As Reflection.Assembly) As PayloadTypes

        ' The Comms assembly itself is rejected, so its own types can only enter through explicit
        ' AddType calls, such as the ones in CALVIZOPayloadTypes.
        If assembly Is _CurrentAssembly Then Throw New InvalidOperationException($"Do not add the Comms Assembly to Payload Types: {_CurrentAssembly.FullName}")

        ' Only exported types are offered, and AddType filters them further.
        Dim publicTypes As Type() = assembly.GetExportedTypes()
        For Each publicType In publicTypes
            AddType(publicType)
        Next

        Return Me

    End Function

    Public Function AddAssemblies(ByVal assemblies As IEnumerable(Of Reflection.Assembly)) As PayloadTypes

        For Each assem In assemblies
            AddAssembly(assem)
        Next

        Return Me

    End Function

    Public Function AddType(ByVal type As Type) As PayloadTypes

        ' Types that fail this test are skipped without error. IsPublic is false for nested types,
        ' so nested types never qualify. The constructor check accepts non-public parameterless
        ' constructors as well.
        If type.IsPublic AndAlso ((type.IsClass AndAlso HasParameterlessContructor(type)) OrElse type.IsEnum) Then
            Me._TypeMap(type.FullName) = type
        End If

        Return Me

    End Function

    Public Function AddTypes(ByVal types As IEnumerable(Of Type)) As PayloadTypes

        For Each type In types
            AddType(type)
        Next

        Return Me

    End Function

    Public Function AddBaseType(ByVal type As Type) As PayloadTypes

        If type.IsPublic AndAlso type.IsClass AndAlso HasParameterlessContructor(type) Then

            Me._BaseTypes.Add(type)

        Else

            ' Unlike AddType, an unsuitable base type is an error rather than being skipped.
            Throw New Exception($"Not a valid base type: {type}")

        End If

        Return Me

    End Function

    Public Function AddBaseTypes(ByVal types As IEnumerable(Of Type)) As PayloadTypes

        For Each type In types
            AddBaseType(type)
        Next

        Return Me

    End Function

    Public Overridable Function GetNameFromType(ByVal targetType As Type) As String Implements IPayloadTypes.GetNameFromType

        Return targetType.FullName

    End Function

    ''' <summary>
    ''' Resolution order is the map, then Type.GetType, then generic construction from the map's
    ''' open definitions. Returns Nothing if all three fail.
    ''' </summary>
    Public Overridable Function GetTypeFromName(ByVal fullname As String) As Type Implements IPayloadTypes.GetTypeFromName

        Dim payloadType As Type = GetTypeMapOrCoreTypeByName(fullname)

        If payloadType Is Nothing Then
            payloadType = GetGenericTypeByName(fullname)
            ' Caching a constructed generic also makes it appear in GetAllTypes.
            If payloadType IsNot Nothing Then _TypeMap(fullname) = payloadType
        End If

        Return payloadType

    End Function

    Public Function GetAllTypes() As IEnumerable(Of Type) Implements IPayloadTypes.GetAllTypes

        Return (Me._TypeMap.Values)

    End Function

    Public Function GetBaseTypes() As IEnumerable(Of Type) Implements IPayloadTypes.GetBaseTypes

        Return (Me._BaseTypes)

    End Function

    Public Sub Clear()

        Me._TypeMap.Clear()
        Me._BaseTypes.Clear()

    End Sub

    Private Function HasParameterlessContructor(ByVal targetType As Type) As Boolean

        Return (targetType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, Type.EmptyTypes, Nothing) IsNot Nothing)

    End Function

    Private Function GetTypeMapOrCoreTypeByName(ByVal fullname As String) As Type

        ' lookup in my TypeMap first
        Dim payloadType As Type = Nothing
        If _TypeMap.TryGetValue(fullname, payloadType) Then
            Return payloadType
        Else
            ' A name without an assembly qualifier is found by Type.GetType only in the calling
            ' assembly or the core library; otherwise this returns Nothing.
            Return Type.GetType(fullname)
        End If

    End Function

    ''' <summary>
    ''' Builds a closed generic from an assembly-qualified generic name. For "Ns.Pair`2[[A.X,
    ''' AsmA],[B.Y, AsmB]]", the definition "Ns.Pair`2" is looked up and the count 2 is read.
    ''' </summary>
    Private Function GetGenericTypeByName(ByVal fullname As String) As Type

        Dim indexOfGeneric As Integer = fullname.IndexOf(Chr(96))
        If indexOfGeneric = -1 Then Return Nothing

        Dim baseGenericTypeName As String = fullname.Substring(0, indexOfGeneric + 2)
        Dim payloadType As Type = GetTypeMapOrCoreTypeByName(baseGenericTypeName)
        If payloadType Is Nothing Then Return Nothing

        ' Only the single digit after the backtick is read, so arity is taken as 1 to 9.
        Dim numGenerics As Integer = fullname.Substring(indexOfGeneric + 1, 1)
        Dim genericArguments(numGenerics - 1) As Type
        Dim currentIndex As Integer = indexOfGeneric + 3
        For n As Integer = 0 To numGenerics - 1
            ' Each argument name runs from just after its "[" to the next comma, or to "]" if
            ' there is no comma. This yields "A.X" and then "B.Y", with the assembly names
            ' dropped.
            Dim pointerToken As Integer = fullname.IndexOf("["c, currentIndex) + 1
            Dim argSeperator As Integer = fullname.IndexOf(","c, pointerToken)
            If argSeperator = -1 Then argSeperator = fullname.IndexOf("]"c, pointerToken)
            currentIndex = argSeperator + 2
            Dim argFullname As String = fullname.Substring(pointerToken, argSeperator - pointerToken)
            genericArguments(n) = GetTypeMapOrCoreTypeByName(argFullname)
        Next
        Return payloadType.MakeGenericType(genericArguments)

    End Function

End Class
