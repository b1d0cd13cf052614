Imports System.Management
Imports ixdeMex.Framework.Core
Imports System.Reflection

Namespace CGCFv2
''' <summary>
''' Exposes the public methods of a derived class as remote calls over a TCP multi-server. Each
''' inbound sentence has a 33-byte header, a payload and a 4-byte CRC. Bytes 0-2 are the marker AA
''' 44 12, byte 3 is the message type, byte 4 is the payload format, bytes 5-8 are the payload
''' length and bytes 9-16 are the event counter; the rest are reserved.
''' </summary>
Public MustInherit Class CALVIZOServerBase

#Region "Events"
    ''' <summary>
    ''' Relays the inner multi-server's NewConnectionReceived event through
    ''' NewConnectionReceivedHandler, so subscribers never need to reach into MultiServer.
    ''' </summary>
    Public Event NewConnectionReceived(NewConnection As CommsV2.TCPMultiServerConnection)
    ''' <summary>
    ''' Raised from SendBandwidthUsageUpdatedHandler with this server as sender instead of the inner
    ''' TCPMultiServer, so listeners see the object they subscribed to.
    ''' </summary>
    Public Event SendBandwidthUsageUpdated(Sender As CALVIZOServerBase, NewkBsRate As Double)
#End Region

#Region "Privates"
    Private ActiveWorkers As IList(Of System.ComponentModel.BackgroundWorker) = New List(Of System.ComponentModel.BackgroundWorker)
    ''' <summary>
    ''' Filled by Start with every type from the interface assemblies; ProcessReceivedData searches
    ''' it by FullName before falling back to Type.GetType for parameter types.
    ''' </summary>
    Private InterfaceTypes As New List(Of Type)
    ''' <summary>
    ''' Reflection cache built once in Start; both method dispatch and IsDeclaredParameterType read
    ''' it, so no call can be served before Start has run.
    ''' </summary>
    Private AvailableMethods() As MethodInfo
    ''' <summary>
    ''' Used only for outgoing broadcast events in GenerateEventBytes; replies to function calls
    ''' echo the format byte of the request instead.
    ''' </summary>
    Private MinimumPayloadMode As PayloadFormat = PayloadFormat.UnEncryptedXML

    Private Property myMultiServer As New CommsV2.TCPMultiServer
    Public ReadOnly Property MultiServer As CommsV2.TCPMultiServer
        Get
            Return myMultiServer
        End Get
    End Property
#End Region

#Region "Generic Serializer Handler"
    ''' <summary>
    ''' One entry per CALVIZOResponseObject(Of base) type, listing the CALVIZOResponseObject(Of
    ''' derived) types found in the interface assemblies, so XmlSerializer can handle polymorphic
    ''' response payloads; derived classes can add entries and then call GenerateSerializers.
    ''' </summary>
    Protected DerivedGenericMaps As New List(Of GenericSerExtension)
#End Region

#Region "Startup and Shutdown"
    ''' <summary>
    ''' Order matters here: type maps and serializers come first, then the method cache, and only
    ''' then is the socket opened, so no data can arrive before AvailableMethods and
    ''' MinimumPayloadMode are set. Null assembly and base-type lists are treated as empty.
    ''' </summary>
    Public Overridable Sub Start(ListenPort As Integer, InterfaceAssemblies As List(Of System.Reflection.Assembly), baseTypes As List(Of Type), Optional ByVal NewPayloadMode As PayloadFormat = PayloadFormat.UnEncryptedXML)
        If InterfaceAssemblies Is Nothing Then InterfaceAssemblies = New List(Of System.Reflection.Assembly)
        If baseTypes Is Nothing Then baseTypes = New List(Of Type)

        For Each asm In InterfaceAssemblies
            ' Types are added with no duplicate check, so listing an assembly twice adds its types
            ' twice; the FullName lookup later still finds them.
            Dim theTypes = asm.GetTypes
            For Each aType In theTypes
                'Add it to our ClientOut methods
                InterfaceTypes.Add(aType)

                'Add it's Generics if needed
                For Each abaseType In baseTypes
                    ' Example: with base type Animal and a type Dog deriving from it, this records
                    ' CALVIZOResponseObject(Of Dog) as a known derived form of
                    ' CALVIZOResponseObject(Of Animal).
                    If aType.IsSubclassOf(abaseType) Then
                        Dim baseGeniricType = GetType(CALVIZOResponseObject(Of )).MakeGenericType(abaseType)
                        Dim derivedGenericType = GetType(CALVIZOResponseObject(Of )).MakeGenericType(aType)

                        ' Looks for an existing map for this base response type, so each base gets
                        ' a single entry that later types are added to.
                        Dim aTester = Me.DerivedGenericMaps.Where(Function(x) x.BaseObjectType.FullName Is baseGeniricType.FullName).FirstOrDefault
                        If aTester Is Nothing Then
                            Dim theGE As New GenericSerExtension
                            theGE.BaseObjectType = baseGeniricType
                            theGE.DerivedObjects.Add(derivedGenericType)
                            Me.DerivedGenericMaps.Add(theGE)
                        Else
                            ' Adds a derived response type only if it is not already listed, so
                            ' one subclass reached through several base types is still listed
                            ' once.
                            If aTester.DerivedObjects.Any(Function(x) x.FullName = derivedGenericType.FullName) = False Then
                                aTester.DerivedObjects.Add(derivedGenericType)
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs after all maps are filled, because each serializer is given the full derived-type
        ' list at construction and cannot learn new types later.
        GenerateSerializers()

        'Get a List of reflection cached methods, leaving out the server's own startup and shutdown, accessors and Object's methods
        AvailableMethods = (From x In Me.GetType.GetMethods(System.Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                            Where x.GetBaseDefinition.DeclaringType IsNot GetType(Object) AndAlso Not x.IsSpecialName AndAlso x.Name <> NameOf(Start) AndAlso x.Name <> NameOf(Shutdown)).ToArray

        'Set my payload mode
        MinimumPayloadMode = NewPayloadMode

        'Configure the Server
        myMultiServer.DefaultCustomSentenceSearch = AddressOf ParseCALVIZOBuffer
        ' NewDataReceived receives each complete sentence that ParseCALVIZOBuffer cuts out of the
        ' stream.
        AddHandler myMultiServer.NewDataReceived, AddressOf NewDataReceived
        AddHandler myMultiServer.ConnectionDropped, AddressOf ConnectionDropped
        AddHandler myMultiServer.SendBandwidthUsageUpdated, AddressOf SendBandwidthUsageUpdatedHandler
        AddHandler myMultiServer.NewConnectionReceived, AddressOf NewConnectionReceivedHandler
        myMultiServer.Start(ListenPort)
    End Sub

    ''' <summary>
    ''' Gathers the derived types of every map into one array and gives it to each map's serializer,
    ''' so a serializer for one base can also handle types registered under another base. Calling it
    ''' again replaces all cached serializers.
    ''' </summary>
    Protected Sub GenerateSerializers()
        Dim aDevivedTypes As New List(Of Type)
        For Each aDerivedObject In Me.DerivedGenericMaps
            aDevivedTypes.AddRange(aDerivedObject.DerivedObjects)
        Next
        Dim asDerivedTypesArray = aDevivedTypes.ToArray

        For Each aDerivedObject In Me.DerivedGenericMaps
            aDerivedObject.SerializerInstance = New System.Xml.Serialization.XmlSerializer(aDerivedObject.BaseObjectType, asDerivedTypesArray)
        Next
    End Sub

    ''' <summary>
    ''' Stops only the inner multi-server; the handlers attached in Start stay attached.
    ''' </summary>
    Public Sub Shutdown()
        myMultiServer.Shutdown()
    End Sub


#End Region

#Region "Connection Management"
    ''' <summary>
    ''' Empty hook that derived classes can override to clean up per-connection state when the
    ''' multi-server reports a dropped connection.
    ''' </summary>
    Protected Overridable Sub ConnectionDropped(Sender As CommsV2.TCPMultiServer, DroppedConnection As CommsV2.TCPMultiServerConnection)

    End Sub
#End Region

#Region "Data Processing"
    ''' <summary>
    ''' Carries the connection and raw sentence to the background worker, since RunWorkerAsync takes
    ''' one state object.
    ''' </summary>
    Protected Class WorkerStartupArgs
        Property Conn As CommsV2.TCPMultiServerConnection
        Property Data() As Byte()
    End Class

    ''' <summary>
    ''' Each sentence gets its own BackgroundWorker, so several calls from one connection can run at
    ''' once and their replies can go out in any order; the echoed event counter is what lets a
    ''' client pair a reply with its request.
    ''' </summary>
    Protected Sub NewDataReceived(Connection As CommsV2.TCPMultiServerConnection, NewSentenceBytes As Byte())
        'New Data was received - queue a worker thread to process the data
        Try
            Dim workerData = New WorkerStartupArgs() With {.Conn = Connection, .Data = NewSentenceBytes}
            Dim newWorker As New System.ComponentModel.BackgroundWorker
            AddHandler newWorker.DoWork, AddressOf ProcessReceivedData
            newWorker.RunWorkerAsync(workerData)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Decodes one sentence, restores an encrypted or compressed payload, reads the function name
    ''' and parameters, and then either invokes a matching method and sends its result back, or
    ''' fires a local event. Any failure on the way is turned into a CALVIZOException reply by the
    ''' outer Catch.
    ''' </summary>
    Protected Overridable Sub ProcessReceivedData(Sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        'Here, we analyze the NewSentenceBytes and try to do something with it
        'There are 3 things we can do here:
        ' 1 - Call a registered method on the server and return the value, if an error occures, we return the exception instead
        ' 2 - Record a new event object for serverOut
        ' 2 - Call a servceOut method locally for registration

        Dim theWorker = CType(e.Argument, WorkerStartupArgs)
        Dim Connection = theWorker.Conn
        Dim NewSentenceBytes = theWorker.Data


        Try
            Dim CALVIZOMessageType As MessageType, newPayloadFormat As PayloadFormat
            Dim newPayloadLength As UInt32, newEventCounter As Int64, CurrentInboundParsingByte As Integer
            ' Reads byte 3 as the message type, byte 4 as the payload format, bytes 5-8 as the
            ' payload length and bytes 9-16 as the event counter. Parsing then starts at offset
            ' 33, the end of the fixed header.
            CALVIZOMessageType = NewSentenceBytes(3)
            newPayloadFormat = NewSentenceBytes(4)
            newPayloadLength = BitConverter.ToUInt32(NewSentenceBytes, 5)
            newEventCounter = BitConverter.ToInt64(NewSentenceBytes, 9)
            CurrentInboundParsingByte = 33

            'Validate the parsing format to make sure we can handle it
            If newPayloadFormat = PayloadFormat.EncryptedXML Then
                'Need to grab the payload, decrypt it, and replace the old payload with the new one
                Dim encryptedPayload As Byte() = New Byte(newPayloadLength - 1) {}
                ' The encrypted block is exactly the payload-length bytes after the header. It is
                ' decrypted and then placed after a copy of the original 33-byte header, so the
                ' parsing code below sees a plain XML sentence.
                Array.Copy(NewSentenceBytes, 33, encryptedPayload, 0, encryptedPayload.Length)
                Dim Key As Byte() = System.Text.Encoding.ASCII.GetBytes("REPLACE_WITH_24_BYTE_KEY")
                Dim IV As Byte() = System.Text.Encoding.ASCII.GetBytes("IV_VALUE")
                Dim decryptedPayload As Byte() = Encryption.TripleDES.Decrypt(encryptedPayload, Key, IV)
                ' Sized for header, plaintext and a 4-byte CRC slot; those last four bytes stay
                ' zero, because nothing after this point reads them.
                Dim newPayload As Byte() = New Byte(33 + decryptedPayload.Length + 4 - 1) {}
                Array.Copy(NewSentenceBytes, 0, newPayload, 0, 33)
                Array.Copy(decryptedPayload, 0, newPayload, 33, decryptedPayload.Length)
                NewSentenceBytes = newPayload
            ElseIf newPayloadFormat = PayloadFormat.GZip Then
                'We need to decompress it and then replace it
                Dim compressedPayload As Byte() = New Byte(newPayloadLength - 1) {}
                ' Same rebuild as the encrypted case: the compressed bytes start at offset 33 and
                ' take up the declared payload length.
                Array.Copy(NewSentenceBytes, 33, compressedPayload, 0, compressedPayload.Length)

                Using msCompressedPayload As New System.IO.MemoryStream(compressedPayload)
                    Using msDecompressedPayload As New System.IO.MemoryStream()
                        Using gZip As New System.IO.Compression.GZipStream(msCompressedPayload, IO.Compression.CompressionMode.Decompress)
                            ' The decompressed stream is read only after the GZipStream's Using
                            ' block ends.
                            gZip.CopyTo(msDecompressedPayload)
                        End Using

                        Dim DecompressedData As Byte() = msDecompressedPayload.ToArray
                        ' Example: if 40 compressed bytes inflate to 120 bytes, the rebuilt
                        ' sentence is 33 + 120 + 4 = 157 bytes, with the payload at offset 33.
                        Dim newPayload As Byte() = New Byte(33 + DecompressedData.Length + 4 - 1) {}
                        Array.Copy(NewSentenceBytes, 0, newPayload, 0, 33)
                        Array.Copy(DecompressedData, 0, newPayload, 33, DecompressedData.Length)
                        NewSentenceBytes = newPayload
                    End Using
                End Using
            End If

            'Parse the function name
            Dim FunctionNameLength As Byte, FunctionName As String
            ' Payload layout: one byte gives the function name length, then come the UTF-8 name
            ' bytes and one byte for the parameter count, so names are limited to 255 bytes and
            ' calls to 255 parameters.
            FunctionNameLength = NewSentenceBytes(CurrentInboundParsingByte)
            CurrentInboundParsingByte += 1
            FunctionName = System.Text.Encoding.UTF8.GetString(NewSentenceBytes, CurrentInboundParsingByte, FunctionNameLength)
            CurrentInboundParsingByte += FunctionNameLength


            'Read the number of parameters
            Dim ParameterCount As Byte = NewSentenceBytes(CurrentInboundParsingByte)
            CurrentInboundParsingByte += 1


            Dim FunctionParams() As Object
            'Step through the number of parameters and decode them
            If ParameterCount > 0 Then
                ' Each parameter entry has a UInt16 type-name length, the UTF-8 type name, a
                ' UInt32 payload length and that many XML bytes.
                ReDim FunctionParams(ParameterCount - 1)
                For X As Integer = 0 To ParameterCount - 1
                    'Get the length of the parameter type name
                    Dim TypeNameLength As UInt16 = BitConverter.ToUInt16(NewSentenceBytes, CurrentInboundParsingByte)
                    CurrentInboundParsingByte += 2
                    'Get the type name of the parameter
                    Dim TypeName As String = System.Text.Encoding.UTF8.GetString(NewSentenceBytes, CurrentInboundParsingByte, TypeNameLength)
                    CurrentInboundParsingByte += TypeNameLength
                    'Get the length of the payload
                    Dim PayloadLength As UInt32 = BitConverter.ToUInt32(NewSentenceBytes, CurrentInboundParsingByte)
                    CurrentInboundParsingByte += 4
                    'Grab the Payload
                    If TypeName = "NOTHING" And PayloadLength = 0 Then
                        'We set nothing
                        FunctionParams(X) = Nothing
                    Else
                        Dim aPayloadType As Type = Nothing

                        ' The loop does not exit early, so if several interface types share a
                        ' FullName, the last one in the list wins.
                        For Each aGoodInterfaceType In InterfaceTypes
                            If aGoodInterfaceType.FullName = TypeName Then
                                aPayloadType = aGoodInterfaceType
                            End If
                        Next

                        ' A type outside the interface assemblies is accepted only if some method
                        ' or event with this function name has a parameter it can be assigned to;
                        ' otherwise it is treated as unresolved.
                        If aPayloadType Is Nothing Then
                            'Try the default load
                            aPayloadType = Type.GetType(TypeName)
                            If aPayloadType IsNot Nothing AndAlso Not IsDeclaredParameterType(FunctionName, aPayloadType) Then aPayloadType = Nothing
                        End If

                        If aPayloadType Is Nothing Then
                            ' Unresolved types abort the whole call, and the outer Catch sends
                            ' this message back to the client as a CALVIZOException.
                            Throw New Exception("A parameter was passed from a CALVIZO Client whose type could not be resolved. The passed type name is: " & TypeName)
                        End If

                        ' Encrypted and GZip payloads were already turned back into plain XML
                        ' above, so all three formats are deserialized the same way here, with a
                        ' new XmlSerializer built for each parameter.
                        If newPayloadFormat = PayloadFormat.UnEncryptedXML Or newPayloadFormat = PayloadFormat.EncryptedXML Or newPayloadFormat = PayloadFormat.GZip Then
                            Dim XMLPayload = System.Text.Encoding.UTF8.GetString(NewSentenceBytes, CurrentInboundParsingByte, PayloadLength)
                            CurrentInboundParsingByte += PayloadLength
                            Using aSR As New System.IO.StringReader(XMLPayload)
                                Dim aSerializer = New System.Xml.Serialization.XmlSerializer(aPayloadType)

                                FunctionParams(X) = aSerializer.Deserialize(aSR)
                            End Using
                        ElseIf newPayloadFormat = PayloadFormat.CustomBinary Then
                            ' Raised into the outer Catch, so a CustomBinary call comes back to
                            ' the client as an exception reply.
                            Throw New Exception("Not yet implemented.")
                        End If
                    End If
                Next
            Else
                ' No parameters are encoded as Nothing, not as an empty array; method matching
                ' below relies on this to accept the first method with the right name.
                FunctionParams = Nothing
            End If


            'Our header is now parsed
            If CALVIZOMessageType = MessageType.FunctionCall_ClientToServer Then
                Dim ReturnObject As Object = Nothing

                'Call the functionName on Console out here
                Dim theMethod As MethodInfo = Nothing
                ' Matching rules: a name containing CALVIZO_INCLUDE_CONNECTION binds to the first
                ' method with that name; a call without parameters binds to the first name match;
                ' otherwise the method's parameters, leaving out TCPMultiServerConnection ones,
                ' must match the arguments in count, and each non-Nothing argument must be
                ' assignable to its parameter.
                For Each aMethod In AvailableMethods
                    If aMethod.Name = FunctionName Then
                        If FunctionName.Contains("CALVIZO_INCLUDE_CONNECTION") Then
                            theMethod = aMethod
                            Exit For
                        Else
                            'We need to look at parameters
                            If FunctionParams Is Nothing Then
                                theMethod = aMethod
                                Exit For
                            Else
                                'Get only the parameters in our quiery that do not have connection
                                Dim methodParams = aMethod.GetParameters
                                ' Connection parameters are filled in by the server further down,
                                ' so the client never sends them and they are left out of the
                                ' count.
                                Dim paramsNoConnect = (From x In methodParams Where Not x.ParameterType Is GetType(CommsV2.TCPMultiServerConnection)).ToArray

                                'This obviouslyh could be optimized, but I need my beauty sleep
                                'so, if the count of my params matches are local ones
                                If paramsNoConnect.Length = FunctionParams.Length Then
                                    'Try to match the types. If they dont, look for another method
                                    Dim GoodMatch As Boolean = True
                                    For X As Integer = 0 To paramsNoConnect.Length - 1
                                        ' A Nothing argument matches any parameter type, so
                                        ' overloads that differ only where Nothing was passed
                                        ' resolve to whichever comes first in AvailableMethods.
                                        If Not FunctionParams(X) Is Nothing Then 'Skip nothing types
                                            If Not paramsNoConnect(X).ParameterType.IsAssignableFrom(FunctionParams(X).GetType) Then
                                                GoodMatch = False
                                            End If
                                        End If
                                    Next
                                    If GoodMatch Then
                                        theMethod = aMethod
                                        Exit For
                                    End If
                                Else
                                    'This count is not the same as our params, look for another
                                End If
                            End If
                        End If
                    End If
                Next

                ' Raised into the outer Catch, which returns this message to the client.
                If theMethod Is Nothing Then Throw New Exception("A local (server side) method could not be found for the remotely called method. Method name: " & FunctionName)


                'NOW, build our generic return object
                ReturnObject = Nothing
                ' Non-generic methods get the receiving connection spliced into their argument
                ' list; generic methods are closed over a type taken from the last argument and
                ' invoked as they are.
                If Not theMethod.ContainsGenericParameters Then
                    'Dont ask me why, but Connection isnt actually returned as a generic method. So we actually need to inject it properly if we have it in the LOCAL method then we take these results and we push em out. Sweet.
                    'Did we pass a connection?
                    Dim PassedConnectionParam = (From x In theMethod.GetParameters Where x.ParameterType Is GetType(CommsV2.TCPMultiServerConnection)).ToList
                    If Not PassedConnectionParam Is Nothing Then
                        If PassedConnectionParam.Count > 0 Then
                            'GOT ONE!!!
                            Dim lMethodParams As List(Of ParameterInfo) = theMethod.GetParameters.ToList
                            Dim lFunParams As List(Of Object) = If(FunctionParams Is Nothing, New List(Of Object), FunctionParams.ToList)

                            For Each aPConnect In lMethodParams
                                If aPConnect.ParameterType Is GetType(CommsV2.TCPMultiServerConnection) Then
                                    ' Each connection is inserted at that parameter's position in
                                    ' the method signature. Walking the parameters in order keeps
                                    ' later positions correct: for a method (a, conn, b) called
                                    ' with [A, B], the list becomes [A, conn, B].
                                    lFunParams.Insert(lMethodParams.IndexOf(aPConnect), Connection)
                                End If
                            Next

                            'Assign the values back to the actual function params
                            FunctionParams = lFunParams.ToArray
                        End If
                    End If

                    ' Invoke wraps any exception thrown by the target in a
                    ' TargetInvocationException, so the reply sent to the client carries that
                    ' wrapper's message.
                    ReturnObject = theMethod.Invoke(Me, FunctionParams)
                Else
                    Dim theTypeParam As Type = Nothing
                    Dim GenericRealeasedMethod As MethodInfo = Nothing
                    ' The type argument is the runtime type of the last argument, or Object when
                    ' that argument is Nothing.
                    If FunctionParams(FunctionParams.Length - 1) Is Nothing Then
                        GenericRealeasedMethod = theMethod.MakeGenericMethod(New Object().GetType)
                    Else
                        theTypeParam = FunctionParams(FunctionParams.Length - 1).GetType
                        GenericRealeasedMethod = theMethod.MakeGenericMethod(theTypeParam)
                    End If

                    ReturnObject = GenericRealeasedMethod.Invoke(Me, FunctionParams)
                End If


                'Ok, NOW, if our return method
                'Serialize the object and push it back to the client
                Dim NewResponse As New List(Of Byte)
                'Add our shorthand header
                NewResponse.AddRange(New Byte() {&HAA, &H44, &H12})
                'Add the message Type
                NewResponse.Add(3)
                'Add the Payload Format
                NewResponse.Add(newPayloadFormat)

                'Start building the payload and serialize it
                Dim NewPayload As New List(Of Byte)
                'Add the length of the function name
                NewPayload.Add(FunctionNameLength)
                'Add the name of the function
                NewPayload.AddRange(System.Text.Encoding.UTF8.GetBytes(FunctionName))
                'Add the number of serializers - 1, for the returned method
                NewPayload.Add(1)


                'Create an outer Type, and an Inner Payload type
                If ReturnObject Is Nothing Then
                    ' A Nothing result is sent as the type name NOTHING with a zero-length
                    ' payload, the same pair the parser above turns back into Nothing.
                    Dim NothingLength As UInt16 = "NOTHING".Length
                    NewPayload.AddRange(BitConverter.GetBytes(NothingLength))
                    NewPayload.AddRange(System.Text.Encoding.UTF8.GetBytes("NOTHING"))
                    Dim PayloadLength As UInt32 = 0
                    NewPayload.AddRange(BitConverter.GetBytes(PayloadLength))

                Else
                    Dim ReturnedType = ReturnObject.GetType
                    Dim TypeName As String = ""
                    If ReturnedType.IsGenericType = False Then
                        TypeName = ReturnedType.FullName
                    Else
                        TypeName = ReturnedType.FullName
                        ' For generic types the name is cut just after the backtick and the digit
                        ' after it, and then each generic argument is appended after a colon. For
                        ' example, List`1[[System.Int32, ...]] becomes
                        ' System.Collections.Generic.List`1:System.Int32.
                        TypeName = Mid(TypeName, 1, TypeName.IndexOf("`") + 1 + 1)
                        TypeName = TypeName
                        For Each aParam In ReturnedType.GetGenericArguments
                            TypeName &= ":" & aParam.FullName
                        Next
                    End If

                    ' The length prefix is the character count of the name; it matches the UTF-8
                    ' bytes written next only while the name is plain ASCII.
                    Dim TypeNameBytes As UInt16 = TypeName.Length
                    NewPayload.AddRange(BitConverter.GetBytes(TypeNameBytes))
                    NewPayload.AddRange(System.Text.Encoding.UTF8.GetBytes(TypeName))

                    ' Finds a derived-type map whose base response type is exactly the runtime
                    ' type of the result, so a polymorphic serializer can be reused.
                    Dim theGenericMap = Me.DerivedGenericMaps.Where(Function(x) x.BaseObjectType.FullName = ReturnObject.GetType.FullName).FirstOrDefault
                    Dim BufferXML As String = ""
                    'Using the same Type object we acquired earlier, create another CALVIZO Message and serialize it.
                    Using sw As New System.IO.StringWriter(New System.Text.StringBuilder)
                        Dim innerSerializer As System.Xml.Serialization.XmlSerializer = Nothing
                        ' Uses the cached polymorphic serializer if there is one. If the map
                        ' exists but has no serializer yet, one is built with every known derived
                        ' type and stored on the map for later calls. Results with no map get a
                        ' plain serializer.
                        If theGenericMap IsNot Nothing AndAlso theGenericMap.SerializerInstance IsNot Nothing Then
                            innerSerializer = theGenericMap.SerializerInstance
                        ElseIf theGenericMap IsNot Nothing AndAlso theGenericMap.SerializerInstance Is Nothing Then
                            Dim allDerivedTypes As New List(Of Type)
                            For Each aDerivedObject In Me.DerivedGenericMaps
                                allDerivedTypes.AddRange(aDerivedObject.DerivedObjects)
                            Next
                            innerSerializer = New System.Xml.Serialization.XmlSerializer(ReturnObject.GetType, allDerivedTypes.ToArray)
                            theGenericMap.SerializerInstance = innerSerializer
                        Else
                            innerSerializer = New System.Xml.Serialization.XmlSerializer(ReturnObject.GetType)
                        End If

                        innerSerializer.Serialize(sw, ReturnObject)
                        BufferXML = sw.ToString
                    End Using

                    Dim payloadBuffer As Byte() = System.Text.Encoding.UTF8.GetBytes(BufferXML)
                    Dim PayloadLength As UInt32 = payloadBuffer.Length
                    NewPayload.AddRange(BitConverter.GetBytes(PayloadLength))
                    NewPayload.AddRange(payloadBuffer)
                End If

                'Encrypt it if we need to
                If newPayloadFormat = PayloadFormat.EncryptedXML Then
                    Dim Key As Byte() = System.Text.Encoding.ASCII.GetBytes("REPLACE_WITH_24_BYTE_KEY")
                    Dim IV As Byte() = System.Text.Encoding.ASCII.GetBytes("IV_VALUE")
                    ' The whole payload, including name, count and type entries, is encrypted, so
                    ' the length written after this describes the ciphertext, not the XML.
                    NewPayload = Encryption.TripleDES.Encrypt(NewPayload.ToArray, Key, IV).ToList
                ElseIf newPayloadFormat = PayloadFormat.GZip Then
                    Using msInputBuffer As New System.IO.MemoryStream(NewPayload.ToArray)
                        Using msOutputBuffer As New System.IO.MemoryStream()
                            Using gZip As New System.IO.Compression.GZipStream(msOutputBuffer, IO.Compression.CompressionMode.Compress)
                                msInputBuffer.CopyTo(gZip)
                            End Using
                            ' The buffer is read only after the GZipStream has been disposed,
                            ' because the compressed stream is finished only on close;
                            ' MemoryStream.ToArray still works on a closed stream.
                            NewPayload = msOutputBuffer.ToArray.ToList
                        End Using
                    End Using
                End If

                'Add the payload length | Event Counter for Back Converstional Events | ReservedID | Reserved | reserved | reserved
                NewResponse.AddRange(BitConverter.GetBytes(Convert.ToUInt32(NewPayload.Count)))
                ' After the payload length comes the request's event counter echoed back, then
                ' four zero UInt32 reserved fields, which bring the header to 3 + 1 + 1 + 4 + 8 +
                ' 16 = 33 bytes.
                NewResponse.AddRange(BitConverter.GetBytes(newEventCounter))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(NewPayload.ToArray)
                ' The CRC covers the header and payload built so far and is appended as the last
                ' four bytes, matching the 33 + payload + 4 length the parser expects.
                NewResponse.AddRange(CalculateBlockCRC32(NewResponse.ToArray))

                'Fires back the the client.
                Connection.Send(NewResponse.ToArray)

            ElseIf CALVIZOMessageType = MessageType.Event_ClientToServer Then
                'Called an Event - There self-consistent CallBack
                Dim myEventInfo = Me.GetType.GetField(FunctionName & "Event", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)


                '<UPDATED FOR CGCFv2>
                If Not myEventInfo Is Nothing Then
                    ' In VB the hidden delegate field behind an event named X is XEvent, so
                    ' reading that field gives the handlers currently subscribed to the event
                    ' named by the client.
                    Dim EventArgs As New FireEventArgs
                    ' The field holds Nothing while no handler is attached; FireEventCallback then
                    ' returns without doing anything.
                    EventArgs.Delegates = myEventInfo.GetValue(Me)
                    EventArgs.Arguments = FunctionParams

                    Dim aThread As New Threading.Thread(AddressOf FireEventCallback)
                    aThread.Name = "CALVIZO Event Thread"
                    ' Handlers run on their own thread, so a slow handler does not hold up this
                    ' worker; nothing is sent back to the client for events.
                    aThread.Start(EventArgs)
                End If
            End If

        Catch ex As Exception
            'Return the exception to the client.
            Try
                ' Re-reads the header fields straight from the sentence, since the ones parsed in
                ' the Try block are out of scope here; if the sentence is too short for this, the
                ' inner Catch drops the reply.
                Dim newPayloadFormat As PayloadFormat = NewSentenceBytes(4)
                Dim newEventCounter As Int64 = BitConverter.ToInt64(NewSentenceBytes, 9)
                Dim FunctionNameLength As Byte = NewSentenceBytes(33)
                Dim FunctionName As String = System.Text.Encoding.UTF8.GetString(NewSentenceBytes, 34, FunctionNameLength)

                ' Error replies have the same message type and framing as normal replies, but
                ' always carry one CALVIZOException entry holding the exception's message.
                Dim NewResponse As New List(Of Byte)
                'Add our shorthand header
                NewResponse.AddRange(New Byte() {&HAA, &H44, &H12})
                'Add the message Type
                NewResponse.Add(3)
                'Add the Payload Format
                NewResponse.Add(newPayloadFormat)


                'Start building the payload and serialize it
                Dim NewPayload As New List(Of Byte)
                'Add the length of the function name
                NewPayload.Add(FunctionNameLength)
                'Add the name of the function
                NewPayload.AddRange(System.Text.Encoding.UTF8.GetBytes(FunctionName))
                'Add the number of serializers - 1, for an exception
                NewPayload.Add(1)

                'Serialize an Exception to the client!
                Dim theCALVIZOException As New CALVIZOException With {.Message = ex.Message}
                ' The generic-name branch follows the same encoding as the success path;
                ' CALVIZOException itself takes the non-generic branch.
                Dim ReturnedType = theCALVIZOException.GetType
                Dim TypeName As String = ""
                If ReturnedType.IsGenericType = False Then
                    TypeName = ReturnedType.FullName
                Else
                    TypeName = ReturnedType.FullName
                    TypeName = Mid(TypeName, 1, TypeName.IndexOf("`") + 1 + 1)
                    TypeName = TypeName
                    For Each aParam In ReturnedType.GetGenericArguments
                        TypeName &= ":" & aParam.FullName
                    Next
                End If

                Dim TypeNameBytes As UInt16 = TypeName.Length
                NewPayload.AddRange(BitConverter.GetBytes(TypeNameBytes))
                NewPayload.AddRange(System.Text.Encoding.UTF8.GetBytes(TypeName))

                'Using the same Type object we acquired earlier, create another CALVIZO Message and serialize it.
                Dim innerSerializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(theCALVIZOException.GetType)
                Dim sw As New System.IO.StringWriter(New System.Text.StringBuilder)
                innerSerializer.Serialize(sw, theCALVIZOException)
                Dim BufferXML As String = sw.ToString

                Dim payloadBuffer As Byte() = System.Text.Encoding.UTF8.GetBytes(BufferXML)
                Dim PayloadLength As UInt32 = payloadBuffer.Length
                NewPayload.AddRange(BitConverter.GetBytes(PayloadLength))
                NewPayload.AddRange(payloadBuffer)

                'Add the payload length | Event Counter for failure event type | Reserved | Reserved | reserved | reserved
                NewResponse.AddRange(BitConverter.GetBytes(Convert.ToUInt32(NewPayload.Count)))
                ' The event counter of the failed request is echoed, so the client can tell which
                ' call failed.
                NewResponse.AddRange(BitConverter.GetBytes(newEventCounter))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(BitConverter.GetBytes(0UI))
                NewResponse.AddRange(NewPayload)
                ' Same CRC framing as a successful reply; the payload here is neither encrypted
                ' nor compressed.
                NewResponse.AddRange(CalculateBlockCRC32(NewResponse.ToArray))

                'Send it back to the client
                Connection.Send(NewResponse.ToArray)

            Catch ex_IgnoreIt As Exception

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Bundles the backing delegate and the decoded arguments, since Thread.Start takes one state
    ''' object.
    ''' </summary>
    Private Class FireEventArgs
        Public Property Delegates As System.MulticastDelegate
        Public Property Arguments As Object()
    End Class

    '<UPDATED FOR CGCFv2>
    Private Sub FireEventCallback(state As Object)
        Dim theEventArgs As FireEventArgs = state

        Dim Delegates As MulticastDelegate = theEventArgs.Delegates
        Dim objects() As Object = theEventArgs.Arguments

        If Delegates Is Nothing Then Exit Sub

        ' Calls each subscriber on its own, so an exception in one handler is swallowed and does
        ' not stop the rest.
        Dim Listeners() As [Delegate] = Delegates.GetInvocationList()

        For Each [Delegate] As [Delegate] In Listeners
            Try
                ' The decoded arguments are passed as they are, so they must match the handler's
                ' parameter list in count and type, or that handler fails silently.
                [Delegate].Method.Invoke([Delegate].Target, objects)
            Catch ex As Exception
            End Try
        Next
    End Sub

    '<UPDATED FOR CGCFv2>
    Protected Sub BroadcastEvent(eventName As String, ParamArray params() As Object)
        ' The connection list is copied first and only connected sockets are used; a failed send
        ' to one client is ignored so the rest still get the event.
        For Each aConnection In (From x In MultiServer.Connections Where Not x.ActiveSocket Is Nothing AndAlso x.ActiveSocket.Connected).ToList
            Try
                ' The message is rebuilt for each connection, so each client's bytes are
                ' serialized separately.
                aConnection.Send(GenerateEventBytes(eventName, params))
            Catch ex As Exception
            End Try
        Next
    End Sub

    '<NEW for CGCFv2>
    Protected Function GenerateEventBytes(EventName As String, ParamArray Params() As Object) As Byte()
        ' Builds a message of type 4 with the same 33-byte header, payload and CRC framing as
        ' replies. The format comes from MinimumPayloadMode and the event counter is always zero.
        Dim Message As New List(Of Byte)

        Message.AddRange(New Byte() {&HAA, &H44, &H12})
        Message.Add(4)
        Message.Add(MinimumPayloadMode)

        Dim Payload As New List(Of Byte)
        ' The name length is the UTF-8 byte count, so it matches the bytes written next even for
        ' non-ASCII names.
        Payload.Add(System.Text.Encoding.UTF8.GetByteCount(EventName))
        Payload.AddRange(System.Text.Encoding.UTF8.GetBytes(EventName))

        If Params Is Nothing = False Then
            Payload.Add(Params.Length)
        Else
            Payload.Add(0)
        End If

        If Params Is Nothing = False Then
            For Each aObj In Params
                ' A Nothing parameter gets type Object, which is not generic, so it always ends up
                ' in the NOTHING branch below.
                Dim aType As Type = If(aObj Is Nothing, GetType(Object), aObj.GetType)

                If aType.IsGenericType = False Then
                    If aObj Is Nothing = False Then
                        'Add the type of this object to the stream
                        Dim TypeNameBytes As UInt16 = aObj.GetType.FullName.Length
                        Payload.AddRange(BitConverter.GetBytes(TypeNameBytes))
                        Payload.AddRange(System.Text.Encoding.UTF8.GetBytes(aObj.GetType.FullName))

                        'Serialize this object into byte array
                        Dim innerSerializer = New System.Xml.Serialization.XmlSerializer(aObj.GetType)
                        Dim sw As New System.IO.StringWriter(New System.Text.StringBuilder)
                        innerSerializer.Serialize(sw, aObj)

                        Dim BufferXML As String = sw.ToString
                        Dim payloadBuffer As Byte() = System.Text.Encoding.UTF8.GetBytes(BufferXML)
                        Dim PayloadLength As UInt32 = payloadBuffer.Length
                        Payload.AddRange(BitConverter.GetBytes(PayloadLength))
                        Payload.AddRange(payloadBuffer)
                    Else
                        'Add "NOTHING" as the type name and a payload length 0
                        Dim NothingLength As UInt16 = "NOTHING".Length
                        Payload.AddRange(BitConverter.GetBytes(NothingLength))
                        Payload.AddRange(System.Text.Encoding.UTF8.GetBytes("NOTHING"))
                        Dim PayloadLength As UInt32 = 0
                        Payload.AddRange(BitConverter.GetBytes(PayloadLength))
                    End If
                Else
                    'Adding a generic object to the buffer
                    Dim TypeName As String = aType.FullName
                    ' Same generic name encoding as function replies: the name up to the backtick
                    ' and one digit, then each argument's full name after a colon.
                    TypeName = Mid(TypeName, 1, TypeName.IndexOf("`") + 1 + 1)
                    TypeName = TypeName
                    For Each aParam In aType.GetGenericArguments
                        TypeName &= ":" & aParam.FullName
                    Next

                    Dim TypeNameBytes As UInt16 = TypeName.Length
                    Payload.AddRange(BitConverter.GetBytes(TypeNameBytes))
                    Payload.AddRange(System.Text.Encoding.UTF8.GetBytes(TypeName))

                    Dim innerSerializer = New System.Xml.Serialization.XmlSerializer(aType)
                    Dim sw As New System.IO.StringWriter(New System.Text.StringBuilder)
                    innerSerializer.Serialize(sw, aObj)

                    Dim BufferXML As String = sw.ToString
                    Dim payloadBuffer As Byte() = System.Text.Encoding.UTF8.GetBytes(BufferXML)
                    Dim PayloadLength As UInt32 = payloadBuffer.Length
                    Payload.AddRange(BitConverter.GetBytes(PayloadLength))
                    Payload.AddRange(payloadBuffer)
                End If

            Next
        End If

        If MinimumPayloadMode = PayloadFormat.EncryptedXML Then
            Dim Key As Byte() = System.Text.Encoding.ASCII.GetBytes("REPLACE_WITH_24_BYTE_KEY")
            Dim IV As Byte() = System.Text.Encoding.ASCII.GetBytes("IV_VALUE")
            ' Encryption or compression covers the whole payload before its length is taken, as in
            ' the function-reply path.
            Payload = Encryption.TripleDES.Encrypt(Payload.ToArray, Key, IV).ToList
        ElseIf MinimumPayloadMode = PayloadFormat.GZip Then
            Using msInputBuffer As New System.IO.MemoryStream(Payload.ToArray)
                Using msOutputBuffer As New System.IO.MemoryStream()
                    Using gZip As New System.IO.Compression.GZipStream(msOutputBuffer, IO.Compression.CompressionMode.Compress)
                        msInputBuffer.CopyTo(gZip)
                    End Using
                    ' Read after the GZipStream is closed so the compressed data is complete.
                    Payload = msOutputBuffer.ToArray.ToList
                End Using
            End Using
        End If


        '                                      | EventCounter - will be zero coming from the server | ReservedID | Reserved | reserved | reserved
        Message.AddRange(BitConverter.GetBytes(Convert.ToUInt32(Payload.Count)))
        ' Broadcast events are not answers to any request, so there is no counter to echo.
        Dim newEventCounter As Int64 = 0
        Message.AddRange(BitConverter.GetBytes(newEventCounter))
        Message.AddRange(BitConverter.GetBytes(0UI))
        Message.AddRange(BitConverter.GetBytes(0UI))
        Message.AddRange(BitConverter.GetBytes(0UI))
        Message.AddRange(BitConverter.GetBytes(0UI))

        Message.AddRange(Payload)
        ' The CRC covers header and payload.
        Message.AddRange(CalculateBlockCRC32(Message.ToArray))

        Return Message.ToArray
    End Function

#End Region

    ''' <summary>
    ''' Passes the inner server's new connection on to this class's subscribers.
    ''' </summary>
    Private Sub NewConnectionReceivedHandler(NewConnection As CommsV2.TCPMultiServerConnection)
        RaiseEvent NewConnectionReceived(NewConnection)
    End Sub

    Private Sub SendBandwidthUsageUpdatedHandler(sender As CommsV2.TCPMultiServer, NewBandwidth As Double)
        'Just pass it up the chain
        RaiseEvent SendBandwidthUsageUpdated(Me, NewBandwidth)
    End Sub

    ''' <summary>
    ''' Returns True when some public method named MemberName, or the Invoke signature of an event
    ''' with that name, has a parameter the type can be assigned to. Throws when neither exists, and
    ''' that exception becomes the client's error reply.
    ''' </summary>
    Private Function IsDeclaredParameterType(MemberName As String, aType As Type) As Boolean
        Dim theMethods As New List(Of MethodInfo)(From x In AvailableMethods Where x.Name = MemberName)
        Dim theEvent = Me.GetType.GetEvent(MemberName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        ' The event's handler signature is taken from its delegate's Invoke method, so event
        ' parameters are checked the same way as method parameters.
        If theEvent IsNot Nothing Then theMethods.Add(theEvent.EventHandlerType.GetMethod("Invoke"))
        If theMethods.Count = 0 Then Throw New Exception("A local (server side) method could not be found for the remotely called method. Method name: " & MemberName)
        Return theMethods.Any(Function(m) m.GetParameters.Any(Function(p) p.ParameterType.IsAssignableFrom(aType)))
    End Function

#Region "Parsing"
    '<NEW FOR CGCFv2>
    Private Function ParseCALVIZOBuffer(InputBuffer As List(Of Byte)) As CommsV2.BufferSearchReturnData
        'Reset our return Object
        Dim aReturn As New CommsV2.BufferSearchReturnData
        ' Cuts as many whole sentences as the buffer holds. Bytes before an AA 44 12 marker are
        ' thrown away. The function stops and hands back the buffer as soon as the header or body
        ' is incomplete, so the rest can be joined with the next data to arrive.
        While InputBuffer.Count > 0
            'We have a piece of input buffer, so we start trying to 
            'breakup sentences out of it.
            'Message must start with AA4412 and be at least 33 Bytes

            'We need at least 3 bytes to continue
            If InputBuffer.Count < 3 Then
                aReturn.RemainingBuffer = InputBuffer
                Return aReturn
            End If

            'Make sure it starts with our new CALVIZO header bytes
            Dim FoundGoodSencence As Boolean = True
            While FoundGoodSencence
                ' The marker search needs three bytes, so a short tail is kept rather than thrown
                ' away, in case it is the start of a marker split across reads.
                If InputBuffer.Count < 3 Then
                    aReturn.RemainingBuffer = InputBuffer
                    Return aReturn
                End If

                If InputBuffer(0) = &HAA And InputBuffer(1) = &H44 And InputBuffer(2) = &H12 Then
                    FoundGoodSencence = False
                Else
                    InputBuffer.RemoveAt(0)
                End If
            End While

            'Make sure we have at least 33 Bytes
            If InputBuffer.Count < 33 Then
                aReturn.RemainingBuffer = InputBuffer
                Return aReturn
            End If

            'Read the payload size from the header
            Dim pseudoCALVIZOBuffer As Byte() = InputBuffer.ToArray
            ' The payload length sits at offset 5, after the three marker bytes, the type byte and
            ' the format byte.
            Dim payloadSize As UInt32 = BitConverter.ToUInt32(pseudoCALVIZOBuffer, 5)

            'See if we have even succeded in getting the whole buffer
            If InputBuffer.Count < 33 + payloadSize + 4 Then
                aReturn.RemainingBuffer = InputBuffer
                Return aReturn
            End If

            'If we are here, we know we have an inbound payload with a lenght
            Dim CALVIZOSencence(33 + payloadSize + 4 - 1) As Byte
            Array.Copy(pseudoCALVIZOBuffer, 0, CALVIZOSencence, 0, CALVIZOSencence.Length)
            aReturn.FoundStrings.Add(CALVIZOSencence)
            ' Only the extracted sentence is removed, so any bytes after it are parsed on the next
            ' pass of the loop.
            InputBuffer.RemoveRange(0, CALVIZOSencence.Length)
        End While

        Return aReturn
    End Function

    ''' <summary>
    ''' The register starts at zero and is not inverted at the end; for each byte, the low 8 bits of
    ''' register XOR byte pick a value from CRC32Value, which is XORed with the register shifted
    ''' right by 8. Returns the four bytes from BitConverter in machine byte order, so the client
    ''' must compute the same thing.
    ''' </summary>
    Private Function CalculateBlockCRC32(InputBuffer As Byte()) As Byte()
        Dim lCRC = 0UI
        Dim lChecksumReg As UInt32 = 0UI
        Dim X As Integer = 0
        For X = 0 To InputBuffer.Length - 1
            ' The mask keeps the shifted register to 24 bits, leaving the top byte for the new
            ' value to fill.
            Dim LookupIndex As UInt32 = (lChecksumReg >> 8) And &HFFFFFF
            lCRC = CRC32Value(((lChecksumReg Xor InputBuffer(X)) And &HFFUI))
            lChecksumReg = LookupIndex Xor lCRC
        Next

        Return BitConverter.GetBytes(lChecksumReg)
    End Function

    ''' <summary>
    ''' Works out the table entry for one 8-bit index on the fly: eight steps that shift right by
    ''' one and XOR in the constant whenever the bit shifted out was 1.
    ''' </summary>
    Private Function CRC32Value(ByVal ulCRC As UInt32) As UInt32
        Dim X As Integer = 0
        For X = 8 To 1 Step -1
            If ulCRC And 1 Then
                ulCRC = (ulCRC >> 1) Xor &HEDB88320UI
            Else
                ulCRC = ulCRC >> 1
            End If
        Next

        Return ulCRC
    End Function

#End Region

#Region "Generic Return Methods"
    ''' <summary>
    ''' Returns an empty response object; clients can call it to check that the server answers.
    ''' </summary>
    Public Function Ping() As CALVIZOResponseObject(Of Object)
        Return New CALVIZOResponseObject(Of Object)
    End Function

    ''' <summary>
    ''' The name contains CALVIZO_INCLUDE_CONNECTION, so dispatch matches it by name alone and the
    ''' calling connection is inserted as its only argument.
    ''' </summary>
    Public Function GetCriticalEventHash_CALVIZO_INCLUDE_CONNECTION(Connection As CommsV2.TCPMultiServerConnection) As CALVIZOResponseObject(Of Int64)
        Try
            ' Returns the connection's EventCounter; an exception is returned inside the response
            ' object instead of being raised.
            Return New CALVIZOResponseObject(Of Int64)(Connection.EventCounter)
        Catch ex As Exception
            Return New CALVIZOResponseObject(Of Int64)(ex)
        End Try
    End Function
#End Region


End Class
End Namespace
