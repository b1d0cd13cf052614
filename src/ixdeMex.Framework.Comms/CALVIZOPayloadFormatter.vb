''' <summary>
''' Converts an RpcContext holding a method name and its parameters into a flat byte payload and
''' parses such a payload back, using the type registry and serializer the caller passes on each
''' call. The payload starts with a one-byte UTF-8 name length and the name, followed by a one-byte
''' parameter count. Each parameter then has a UInt16 type-name length, the type name, a UInt32
''' value length and the serialized value as UTF-8 text. A null parameter is written as a shared
''' block that names NULL_IDENTIFIER and has a zero value length. UnformatPayload reads the fields
''' in the same order FormatPayload writes them, and BitConverter handles the lengths at both ends,
''' so both ends must share byte order.
''' </summary>
Public Class CALVIZOPayloadFormatter
    Implements IPayloadFormatter

#Region " Static members "
    Private Const NULL_IDENTIFIER As String = "NOTHING"
    ''' <summary>
    ''' The shared constructor builds this once, and it is appended unchanged for each null
    ''' parameter: a 2-byte length of 7, the 7 bytes of NULL_IDENTIFIER, then a 4-byte zero, 13
    ''' bytes in all.
    ''' </summary>
    Private Shared ReadOnly _NullParamBytes As Byte()

    Shared Sub New()
        _NullParamBytes = GetNullParamBytes()
    End Sub

    Private Shared Function GetNullParamBytes() As Byte()
        Dim payloadBytes As New List(Of Byte)

        '### NULL identifier string (for null parameters)
        Dim lenNull As UInt16 = NULL_IDENTIFIER.Length
        payloadBytes.AddRange(BitConverter.GetBytes(lenNull))
        payloadBytes.AddRange(Text.Encoding.UTF8.GetBytes(NULL_IDENTIFIER))
        Dim nullParamValueLength As UInt32 = 0
        payloadBytes.AddRange(BitConverter.GetBytes(nullParamValueLength))

        Return payloadBytes.ToArray()
    End Function
#End Region

#Region " Properties "
    Public ReadOnly Property PayloadFormat As PayloadFormat = PayloadFormat.UnEncrypted Implements IPayloadFormatter.PayloadFormat
#End Region


#Region " Public methods "
    ''' <summary>
    ''' The context is declared ByRef but is only read here.
    ''' </summary>
    Public Overridable Function FormatPayload(ByVal payloadTypes As IPayloadTypes, ByVal serializer As IPayloadSerializer, ByRef context As RpcContext) As Byte() Implements IPayloadFormatter.FormatPayload
        Dim payloadBytes As New List(Of Byte)

        '### Function Name
        AddMethodName(payloadBytes, context.MethodName)

        '### Parameter Count
        AddParamCount(payloadBytes, context.Parameters)

        '### Analyze, serialize and package each parameter...
        If (context.Parameters IsNot Nothing) Then
            For Each parameter In context.Parameters
                If (parameter Is Nothing) Then
                    payloadBytes.AddRange(_NullParamBytes)
                Else
                    '### Dig out the inner mose exception (in a C.G.C.F exception wrapper object)...
                    If (TypeOf (parameter) Is Exception) Then
                        ' Reassigning the loop variable only changes what gets serialized, and the
                        ' context's own array still holds the original exception. The type name
                        ' written afterwards is the wrapper's, not the original exception type's.
                        parameter = New CALVIZOException(parameter)
                    End If

                    ' UnformatPayload later passes this name to GetTypeFromName, so both ends need
                    ' matching type registrations.
                    Dim paramTypeName = payloadTypes.GetNameFromType(parameter.GetType())

                    AddValueParam(payloadBytes, serializer, paramTypeName, parameter)
                End If
            Next
        End If

        Return payloadBytes.ToArray()
    End Function

    Public Overridable Function UnformatPayload(ByVal payloadTypes As IPayloadTypes, ByVal serializer As IPayloadSerializer, ByVal bytes As Byte()) As RpcContext Implements IPayloadFormatter.UnformatPayload
        ' bytesPointer is the only read cursor. Each read advances it by the bytes consumed, so a
        ' field read with the wrong size shifts every field after it.
        Dim bytesPointer As Integer = 0

        '### Function Name
        Dim lenFunctionName As Byte = bytes(bytesPointer)
        bytesPointer += 1
        Dim methodName As String = Text.Encoding.UTF8.GetString(bytes, bytesPointer, lenFunctionName)
        bytesPointer += lenFunctionName

        '### How many parameters are there?
        Dim numParams As Byte = bytes(bytesPointer)
        bytesPointer += 1

        '### Transfer all parameters to the function array
        Dim arrayParams As Object() = If(numParams = 0, Nothing, New Object(numParams - 1) {})
        ' With a count of 0 the array stays Nothing and the loop runs no times, because numParams
        ' - 1 widens to the Integer -1. RpcContext then receives Nothing rather than an empty
        ' array.
        For n = 0 To numParams - 1
            '### Get parameter's type name
            Dim lenTypeFullName As UInt16 = BitConverter.ToUInt16(bytes, bytesPointer)
            bytesPointer += 2
            Dim parameterTypeName As String = Text.Encoding.UTF8.GetString(bytes, bytesPointer, lenTypeFullName)
            bytesPointer += lenTypeFullName

            '### Get parameter value
            Dim parameterRawLength As UInt32 = BitConverter.ToUInt32(bytes, bytesPointer)
            bytesPointer += 4
            ' Both conditions must hold for a null to be read. A value named NULL_IDENTIFIER with
            ' a non-zero length goes on to normal type resolution.
            If (parameterTypeName = NULL_IDENTIFIER) AndAlso (parameterRawLength = 0) Then
                arrayParams(n) = Nothing
            Else
                '### Get the type
                Dim paramType As Type = payloadTypes.GetTypeFromName(parameterTypeName)
                ' A type name that cannot be resolved stops the whole parse, and none of the
                ' parameters are returned.
                If (paramType Is Nothing) Then
                    Throw New CALVIZOConfigurationException(String.Format("A parameter was passed from a CALVIZO Client whose type could not be resolved. The passed type name is: {0}", parameterTypeName))
                End If

                '### Extract actual parameter value, deserialize to original type
                Dim parameterSerialized As String = Text.Encoding.UTF8.GetString(bytes, bytesPointer, CInt(parameterRawLength))
                bytesPointer += CInt(parameterRawLength)
                arrayParams(n) = serializer.Deserialize(parameterSerialized, paramType)
            End If
        Next

        Return New RpcContext(methodName, arrayParams)
    End Function
#End Region

#Region " Helper methods... "
    Private Sub AddMethodName(ByVal payloadBytes As List(Of Byte), ByVal methodName As String)
        ' With Visual Basic's default integer checks, a name longer than 255 UTF-8 bytes raises
        ' OverflowException when it is assigned to the Byte.
        Dim lenFunctionName As Byte = Text.Encoding.UTF8.GetByteCount(methodName)
        payloadBytes.Add(lenFunctionName)
        payloadBytes.AddRange(Text.Encoding.UTF8.GetBytes(methodName))
    End Sub

    Private Sub AddParamCount(ByVal payloadBytes As List(Of Byte), ByVal params As Object())
        ' Nothing and an empty array both write a count of 0, which UnformatPayload turns back
        ' into Nothing. A count over 255 overflows the Byte the same way a long name does.
        Dim parameterCount As Byte = If(params Is Nothing, 0, params.Length)
        payloadBytes.Add(parameterCount)
    End Sub

    Private Sub AddValueParam(ByVal payloadBytes As List(Of Byte), ByVal serializer As IPayloadSerializer, ByVal paramTypeName As String, ByVal param As Object)
        '### Object type
        Dim lenParamType As UInt16 = paramTypeName.Length
        payloadBytes.AddRange(BitConverter.GetBytes(lenParamType))
        payloadBytes.AddRange(Text.Encoding.UTF8.GetBytes(paramTypeName))

        '### Serialized value 
        Dim paramSerialized As String = serializer.Serialize(param)
        ' The length prefix counts the UTF-8 bytes of the serialized text, which is what
        ' UnformatPayload hands to GetString. For example, the text "42" gives the prefix 2
        ' followed by 2 bytes.
        Dim paramSerializedRaw As Byte() = Text.Encoding.UTF8.GetBytes(paramSerialized)
        Dim lenParamSerialized As UInt32 = paramSerializedRaw.Length
        payloadBytes.AddRange(BitConverter.GetBytes(lenParamSerialized))
        payloadBytes.AddRange(paramSerializedRaw)
    End Sub
#End Region

End Class
