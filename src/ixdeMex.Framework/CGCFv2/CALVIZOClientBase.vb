Imports System.Reflection
Imports System.Threading
Imports System.IO.Compression
Imports ixdeMex.Framework.CommsV2
Imports ixdeMex.Framework.CommsV2.Parsing
Imports ixdeMex.Framework.Core.Encryption
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

Namespace CGCFv2
    ''' <summary>
    ''' Client side of a framed TCP remote procedure call protocol. CallRemoteFuntion writes a
    ''' function name and XML-serialized parameters into a frame (three-byte prefix, 33-byte header,
    ''' payload optionally TripleDES-encrypted or GZip-compressed, 4-byte checksum). It sends the
    ''' frame and blocks until NewDataReceived signals a reply with the same name and transaction ID
    ''' through the shared PendingRemoteFunctionCalls list. ParseCGCFv2 cuts the incoming byte
    ''' stream into whole frames; NewDataReceived decodes each one, either completing a pending call
    ''' or raising a derived class's event on a new thread. Connect must run first; status changes
    ''' cancel pending calls and drive an optional keep-alive Ping.
    ''' </summary>
    Public Class CALVIZOClientBase
        Public Event StatusChanged(ByVal sender As CALVIZOClientBase)
        Public Event TransactionCountChanged(ByVal sender As CALVIZOClientBase)
        ''' <summary>
        ''' Backing field for TransactionCount; it is only written through the private setter, so
        ''' every change raises TransactionCountChanged.
        ''' </summary>
        Private _TransactionCount As Long
        Public Property TransactionCount As Long
            Get
                Return _TransactionCount
            End Get

            Private Set(ByVal value As Long)
                _TransactionCount = value
                ' Raised on the thread of the calling CallRemoteFuntion while TransactionIDLocker
                ' is held, so handlers run before that call's frame is sent and should not block.
                RaiseEvent TransactionCountChanged(Me)
            End Set
        End Property
        ''' <summary>
        ''' Whole frame lengths, header and checksum included, added per call in CallRemoteFuntion
        ''' under TransactionIDLocker.
        ''' </summary>
        Public Property BytesSent As Long
        ''' <summary>
        ''' Sum of the frame lengths handed to NewDataReceived, counted before any decryption or
        ''' decompression; updated without a lock.
        ''' </summary>
        Public Property BytesReceived As Long
        ''' <summary>
        ''' Reports NotStarted before Connect and after Disconnect, since both leave no connection
        ''' object; otherwise it defers to the TCPClient.
        ''' </summary>
        Public ReadOnly Property Status As CommsV2.ConnectionStatus
            Get
                If ClientConnection Is Nothing Then
                    Return ConnectionStatus.NotStarted
                Else
                    Return ClientConnection.Status
                End If
            End Get
        End Property
        ''' <summary>
        ''' Milliseconds CallRemoteFuntion waits for a reply unless a CALVIZOCustomTimeout parameter
        ''' overrides it; 30000 is 30 seconds.
        ''' </summary>
        Public Overridable Property DefaultRPCTimeout As Integer = 30000
        ''' <summary>
        ''' Declared WithEvents so NewDataReceived and ConnStatusChange are attached to whichever
        ''' TCPClient Connect assigns here, and detached when Disconnect sets it to Nothing.
        ''' </summary>
        Private WithEvents _ClientConnection As TCPClient
        Private ReadOnly Property ClientConnection As TCPClient
            Get
                Return _ClientConnection
            End Get
        End Property
        ''' <summary>
        ''' Calls awaiting a reply. Each entry is added before its frame is sent and removed by its
        ''' own caller after the wait, and every access locks on the list itself because callers,
        ''' NewDataReceived and CancelPendingCalls reach it from different threads.
        ''' </summary>
        Private ReadOnly Property PendingRemoteFunctionCalls As List(Of RPCInfo) = New List(Of RPCInfo)
        ''' <summary>
        ''' Random is not thread-safe, so Next is only called under TransactionIDLocker; the IDs are
        ''' non-negative Int32 values widened to Long.
        ''' </summary>
        Private TransactionIDGenerator As New Random
        ''' <summary>
        ''' Also guards the TransactionCount and BytesSent updates so both move together.
        ''' </summary>
        Private TransactionIDLocker As New Object
        ''' <summary>
        ''' Set by Connect; ConnStatusChange only starts or stops the keep-alive timer when this is
        ''' True.
        ''' </summary>
        Private CALVIZOKeepAliveActive As Boolean = False
        ''' <summary>
        ''' Its Elapsed event fires on a thread-pool thread and is handled by KeepAliveTimerElapsed.
        ''' </summary>
        Private WithEvents CALVIZOKeepAliveTimer As New System.Timers.Timer

        ''' <summary>
        ''' Carries an event's handler list and decoded arguments to FireEventCallback through the
        ''' single state object Thread.Start accepts.
        ''' </summary>
        Private Class FireEventArgs
            Public Property Delegates As MulticastDelegate
            Public Property Arguments As Object()
        End Class

        ''' <summary>
        ''' Types gathered by Connect from the payload assemblies; NewDataReceived resolves incoming
        ''' type names against their FullName. Disconnect clears it, and Connect only adds types not
        ''' already present.
        ''' </summary>
        Private InterfaceTypes As List(Of Type) = New List(Of Type)
        ''' <summary>
        ''' Chosen by Connect; written as byte 4 of each outgoing frame and decides whether the
        ''' parameter block is encrypted, compressed or sent as is.
        ''' </summary>
        Private PayloadMode As PayloadFormat = PayloadFormat.UnEncryptedXML
        ''' <summary>
        ''' One entry per CALVIZOResponseObject(Of base) type, listing the CALVIZOResponseObject(Of
        ''' derived) types its XmlSerializer must know; shared by Connect, GenerateSerializers on a
        ''' pool thread, and NewDataReceived.
        ''' </summary>
        Protected DerivedGenericMaps As List(Of GenericSerExtension) = New List(Of GenericSerExtension)

        '########################################################################################################################################
        '# Name     : Connect                                                                                                               #
        '# Inputs   : Connection Settings as a Tcpclient settings object                                                                    #
        '#            List of Interface Assemblies                                                                                          #
        '#            CALVIZO Keep Alive - Boolean flag that turns on the 'send a ping every XX seconds to keep connection alive'             #
        '#            Option                                                                                                                #
        '# Returns  : Nothing                                                                                                               #
        '# Comments : Uses the provided interface assemblies along with the included base interfaces to hook into the CGCS server          #
        '########################################################################################################################################

        Public Sub Connect(
             ByVal ConnectionSettings As TCPClientSettings,
             ByVal InterfaceAssemblies As List(Of Assembly),
             ByVal NewPayloadMode As PayloadFormat,
             ByVal baseTypes As List(Of Type),
             Optional ByVal CALVIZOKeepAlive As Boolean = False
        )

            ' Convert the interfaces to the type names loaded into the memory: the given assemblies
            ' plus this one, which holds the base types (CALVIZOResponseObject, CALVIZOException)
            Dim PayloadAssemblies As New List(Of Assembly)
            ' Nothing is accepted here and leaves only this assembly's types.
            If InterfaceAssemblies IsNot Nothing Then PayloadAssemblies.AddRange(InterfaceAssemblies)
            ' Adding this assembly means the base response and exception types can always be
            ' resolved by name, even when the caller passes no assemblies.
            If Not PayloadAssemblies.Contains(GetType(CALVIZOClientBase).Assembly) Then PayloadAssemblies.Add(GetType(CALVIZOClientBase).Assembly)

            For Each thisAssy As Assembly In PayloadAssemblies
                ' GetTypes throws ReflectionTypeLoadException if any type in the assembly cannot
                ' be loaded, which aborts Connect before any connection is created.
                Dim thisAssyTypes As List(Of Type) = thisAssy.GetTypes.ToList
                ' Drops types whose full name contains .My., such as the helpers under a Visual
                ' Basic project's My namespace.
                Dim trimmed As List(Of Type) = thisAssyTypes.Where(Function(x) x.FullName.Contains(".My.") = False).ToList
                ' ToList runs the query before AddRange, and types already collected are skipped,
                ' so a second Connect or an assembly listed twice adds nothing twice.
                Me.InterfaceTypes.AddRange(
                    (From thistype As Type In trimmed
                    Where InterfaceTypes.Contains(thistype) = False).ToList
                )
            Next

            ' Prepare generic serializers
            For Each thisType In InterfaceTypes
                ' baseTypes is walked for every collected type, and the collected set always
                ' contains this class, so baseTypes must be a list, though it may be empty.
                For Each baseType In baseTypes
                    ' Only strict subclasses match; a base type itself is not registered as
                    ' derived. Example: with Animal in baseTypes and Dog deriving from it,
                    ' CALVIZOResponseObject(Of Dog) is listed under CALVIZOResponseObject(Of
                    ' Animal).
                    If (thisType.IsSubclassOf(baseType)) Then
                        Dim ResponseType As Type
                        Dim ResponseInterface As Type

                        ' This is how you to generic typing with System.Reflection and avoid compiler typing checks
                        ResponseType = GetType(CALVIZOResponseObject(Of )).MakeGenericType(baseType)
                        ' The closed generic types are built at run time because both the base and
                        ' the derived type are only known as Type values.
                        ResponseInterface = GetType(CALVIZOResponseObject(Of )).MakeGenericType(thisType)

                        ' Build the serializer if necessary
                        Dim serializer As GenericSerExtension = (From x In DerivedGenericMaps Where x.BaseObjectType.FullName Is ResponseType.FullName).FirstOrDefault
                        ' The first derived type seen for a base creates the map; later ones are
                        ' appended to it.
                        If serializer Is Nothing Then
                            Dim thisSerializer As New GenericSerExtension
                            thisSerializer.BaseObjectType = ResponseType
                            thisSerializer.DerivedObjects.Add(ResponseInterface)
                            DerivedGenericMaps.Add(thisSerializer)
                        Else
                            ' Compared by full name so a derived response type is listed once even
                            ' if several base types or repeated Connect calls lead to it.
                            If serializer.DerivedObjects.Any(Function(x As Type) x.FullName = ResponseInterface.FullName) = False Then
                                serializer.DerivedObjects.Add(ResponseInterface)
                            End If
                        End If
                    End If
                Next
            Next
            ' XmlSerializer construction is costly, so it runs on a pool thread while the
            ' connection starts; if a frame arrives first, NewDataReceived builds the missing
            ' serializer itself.
            ThreadPool.QueueUserWorkItem(Sub(x As Object) GenerateSerializers())

            ' Read by ConnStatusChange when the connection reports its status, so it is set before
            ' Start.
            Me.CALVIZOKeepAliveActive = CALVIZOKeepAlive

            ' A fresh connection object per Connect; assigning it through the WithEvents field
            ' attaches the two Handles methods.
            _ClientConnection = New TCPClient()
            ClientConnection.ConnectSynchronously = ConnectionSettings.ConnectSynchronously
            ClientConnection.RemoteHost = ConnectionSettings.RemoteHost
            ClientConnection.RemotePort = ConnectionSettings.RemotePort
            ClientConnection.ProxyServer = ConnectionSettings.ProxyServer
            ' Registers ParseCGCFv2 as the connection's search over buffered bytes, so incoming
            ' data is cut into complete frames before NewDataReceived reads them by fixed offsets.
            ClientConnection.ActiveCustomSentenceSearch = New Parsing.CustomSencenceSearch(AddressOf ParseCGCFv2)

            ' Set before Start so neither outgoing calls nor replies on the new connection see the
            ' previous mode.
            Me.PayloadMode = NewPayloadMode

            ' Started last so the type list, payload mode and parser are all in place before any
            ' frame can arrive.
            ClientConnection.Start()
        End Sub

        ''' <summary>
        ''' Each serializer is given the union of all derived types, not only its own, so XML for
        ''' one base may contain types registered under another.
        ''' </summary>
        Protected Sub GenerateSerializers()
            ' This sub will find out all the serializers for the underlying types so when they are needed for serialization they are already loaded
            ' Make a list of all the derived objects
            Dim allObjects As New List(Of Type)
            For Each thisSerializer As GenericSerExtension In Me.DerivedGenericMaps
                allObjects.AddRange(thisSerializer.DerivedObjects)
            Next

            'Added from http://stackoverflow.com/questions/25638760/are-xmlserializer-instances-cached
            Dim interfaceArray As Type() = allObjects.ToArray() 'Pass some additional types here that you expect to
            'appear as "hidden types" in an object being serialized
            For Each thisSerializer As GenericSerExtension In DerivedGenericMaps
                ' May replace an instance NewDataReceived already built on demand; both are built
                ' from the same union of derived types.
                thisSerializer.SerializerInstance = New XmlSerializer(thisSerializer.BaseObjectType, interfaceArray)
            Next
        End Sub

        ''' <summary>
        ''' Requires an earlier Connect: with no connection object the Shutdown call throws
        ''' NullReferenceException.
        ''' </summary>
        Public Sub Disconnect()
            _ClientConnection.Shutdown()
            ' Clearing the field detaches its handlers, makes Status report NotStarted and makes
            ' CallRemoteFuntion refuse new calls.
            _ClientConnection = Nothing
            ' DerivedGenericMaps is kept, so a later Connect only adds to it.
            InterfaceTypes.Clear()
        End Sub

        '########################################################################################################################################
        '# Name     : CallRemoteFunction                                                                                                    #
        '# Inputs   : Parent Name, parameter list                                                                                            #
        '# Returns  : Generic type associated with the call. Calls that return void should be called with "Object"                          #
        '#            "T" is the delegate type associated with the function                                                                 #
        '# Comments : Sends a remote procedure call to the calling server. Use "Nothing" as the parameter value for no parameters.         #
        '#            T MUST be typed as Object to handle functions that return Void, otherwise you get a compile error                      #
        '# Caveats  : Objects that are ByRef are not copied back into the original variable.                                                #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '########################################################################################################################################
        Protected Function CallRemoteFuntion(Of T)(ByVal ParentName As String, ByVal ParamArray Params() As Object) As T
            ' Check to see if the connection has terminated
            If ClientConnection Is Nothing Then Throw New Exception("Error: You do not have a valid connection to the server. Please try again later.")
            ' Both checks fail fast with the same message; a frame is only sent while the
            ' TCPClient reports Connected.
            If ClientConnection.Status <> CommsV2.ConnectionStatus.Connected Then Throw New Exception("Error: You do not have a valid connection to the server. Please try again later.")

            ' Get custom timeout, if any
            Dim CallTimeout As Integer = DefaultRPCTimeout
            ' A CALVIZOCustomTimeout parameter is a local control value: its milliseconds replace
            ' DefaultRPCTimeout and it is removed so it is never sent. Example: Ping passes only
            ' one, so its frame carries zero parameters and the call waits 10000 ms.
            If Params IsNot Nothing Then
                ' See if there's a custom timeout
                For Each thisParam As Object In Params
                    ' The loop walks the original array, so if several are passed the last one
                    ' sets the timeout and all of them are removed.
                    If TypeOf thisParam Is CALVIZOCustomTimeout Then
                        CallTimeout = CType(thisParam, CALVIZOCustomTimeout).CustomTimeout
                        Dim NewParamList As List(Of Object) = Params.ToList
                        NewParamList.Remove(thisParam)
                        Params = NewParamList.ToArray
                    End If
                Next
            End If

            ' Declare the output variable
            Dim FunctionReturn As T

            ' Build the function call
            Dim FunctionCall As New List(Of Byte)
            ' Frame header, 33 bytes in all: three-byte prefix, message type byte, payload format
            ' byte, 4-byte payload length, 8-byte transaction ID and 16 reserved bytes; the
            ' payload and a 4-byte checksum follow.
            FunctionCall.AddRange({&HAA, &H44, &H12})
            ' Message type byte for an outgoing call; NewDataReceived reads this position, offset
            ' 3, on incoming frames.
            FunctionCall.Add(1)
            ' The PayloadFormat value is narrowed to the single format byte at offset 4.
            FunctionCall.Add(PayloadMode)

            ' Serialize and process paramers
            Dim CallParamsSerialized As New List(Of Byte)
            ' The name is prefixed by a single length byte, so it must fit in 255 UTF-8 bytes.
            CallParamsSerialized.Add(Encoding.UTF8.GetByteCount(ParentName))
            CallParamsSerialized.AddRange(Encoding.UTF8.GetBytes(ParentName))
            If Params IsNot Nothing Then
                ' The parameter count is also one byte, so at most 255 parameters fit; Nothing and
                ' an empty array both send zero.
                CallParamsSerialized.Add(CType(Params.Length, Byte))
            Else
                CallParamsSerialized.Add(0)
            End If

            Try
                If Params IsNot Nothing Then
                    ' Loop over the call parameters and process each one
                    For Each ThisCallParam As Object In Params
                        ' Each parameter is written as a 2-byte type-name length, the type's full
                        ' name, a 4-byte XML length and the UTF-8 XML text; BitConverter writes
                        ' the lengths in the machine's byte order, which the receiver reads back
                        ' the same way.
                        If ThisCallParam IsNot Nothing Then
                            ' This is what we want to see as a status of a legitimate type name.
                            Dim TypeNameLength As UInt16 = ThisCallParam.GetType.FullName.Length
                            CallParamsSerialized.AddRange(System.BitConverter.GetBytes(TypeNameLength))
                            CallParamsSerialized.AddRange(Encoding.UTF8.GetBytes(ThisCallParam.GetType.FullName))

                            ' Build the serialization buffer and add it to the command
                            Dim XMLSerialize As New XmlSerializer(ThisCallParam.GetType)
                            ' XmlSerializer writes into a string through the StringWriter; only
                            ' afterwards is the text encoded to UTF-8 for the frame.
                            Dim StringBuilder As System.IO.StringWriter = New System.IO.StringWriter(New System.Text.StringBuilder)
                            XMLSerialize.Serialize(StringBuilder, ThisCallParam)
                            Dim XMLText As String = StringBuilder.ToString
                            Dim XMLTextBytes() As Byte = Encoding.UTF8.GetBytes(XMLText)
                            ' The length of the encoded bytes, not of the string, so the receiver
                            ' can slice out exactly this XML.
                            Dim XMLTextLength As UInt32 = XMLTextBytes.Length
                            CallParamsSerialized.AddRange(System.BitConverter.GetBytes(XMLTextLength))
                            CallParamsSerialized.AddRange(XMLTextBytes)
                        Else
                            ' The parameter is nothing, send that over
                            Dim TypeNameLength As UInt16 = "NOTHING".Length
                            CallParamsSerialized.AddRange(System.BitConverter.GetBytes(TypeNameLength))
                            CallParamsSerialized.AddRange(Encoding.UTF8.GetBytes("NOTHING"))
                            Dim XMLTextLength As UInt32 = 0
                            CallParamsSerialized.AddRange(System.BitConverter.GetBytes(XMLTextLength))
                        End If
                    Next
                End If

                ' Encrypt if required
                If PayloadMode = PayloadFormat.EncryptedXML Then
                    Dim ThisKey() As Byte = New Byte(23) {} ' Shared 24-byte key, set to the server's key
                    Dim ThisIV() As Byte = New Byte(7) {} ' Shared 8-byte IV, set to the server's IV
                    ' Only the parameter block is transformed; the header stays plain so the
                    ' receiver can find the frame and its length. The payload length written next
                    ' is that of the transformed bytes.
                    CallParamsSerialized = TripleDES.Encrypt(CallParamsSerialized.ToArray, ThisKey, ThisIV).ToList
                ElseIf PayloadMode = PayloadFormat.GZip Then
                    ' GZip mode compresses the same parameter block; the GZipStream's Using must
                    ' close before the output is read, because its final bytes are only written
                    ' when it is disposed.
                    Using ThisInputStream As MemoryStream = New System.IO.MemoryStream(CallParamsSerialized.ToArray)
                        Using ThisOutputStream As New MemoryStream
                            Using compressionStream As New GZipStream(ThisOutputStream, CompressionMode.Compress)
                                ThisInputStream.CopyTo(compressionStream)
                            End Using
                            ' ToArray still works on a MemoryStream that the GZipStream's disposal
                            ' has closed.
                            CallParamsSerialized = ThisOutputStream.ToArray().ToList
                        End Using
                    End Using
                End If

                ' Add the payload length
                FunctionCall.AddRange(System.BitConverter.GetBytes(Convert.ToUInt32(CallParamsSerialized.Count)))

                ' Create and set the transaction ID
                Dim TransactionID As Long = Long.MinValue

                ' Random is not thread-safe, so concurrent callers draw their IDs under the lock.
                SyncLock TransactionIDLocker
                    TransactionID = TransactionIDGenerator.Next
                End SyncLock

                ' Serialize and add the transaction ID to the call 
                FunctionCall.AddRange(System.BitConverter.GetBytes(TransactionID))

                ' Add the reserved bytes
                FunctionCall.AddRange(New Byte(3) {})
                ' Together with the line above, sixteen reserved zero bytes in four groups of four
                ' complete the 33-byte header.
                FunctionCall.AddRange(New Byte(3) {})
                FunctionCall.AddRange(New Byte(3) {})
                FunctionCall.AddRange(New Byte(3) {})

                ' Add the payload
                FunctionCall.AddRange(CallParamsSerialized)

                ' The checksum covers every byte before it, header and payload. Example: a
                ' 100-byte payload gives a frame of 33 + 100 + 4 = 137 bytes, the same total
                ' ParseCGCFv2 waits for.
                FunctionCall.AddRange(CalculateBlockCRC32(FunctionCall.ToArray))


                ' Add to the pending function call list
                Dim NewInfo As New RPCInfo(ParentName, TransactionID)
                ' Registered before Send so a fast reply cannot arrive before there is an entry to
                ' match it.
                SyncLock PendingRemoteFunctionCalls
                    PendingRemoteFunctionCalls.Add(NewInfo)
                End SyncLock

                SyncLock TransactionIDLocker
                    ' Incrementing through the property raises TransactionCountChanged while the
                    ' lock is held.
                    TransactionCount += 1
                    BytesSent += FunctionCall.Count
                End SyncLock
                ' Send runs on the caller's thread; the caller then blocks on the entry's event.
                ClientConnection.Send(FunctionCall.ToArray)

                ' The event is set by NewDataReceived on a matching reply or on a reply it cannot
                ' read, or by CancelPendingCalls; False means the timeout ran out first.
                If NewInfo.ResetEvent.WaitOne(CallTimeout, False) = False Then
                    SyncLock PendingRemoteFunctionCalls
                        ' Removed before throwing so a late reply finds no entry and is dropped.
                        PendingRemoteFunctionCalls.Remove(NewInfo)
                    End SyncLock
                    NewInfo.Dispose()
                    NewInfo = Nothing
                    Throw New CALVIZOTimeoutException("The remote server failed to reply to a call of function" & ParentName & " with transaction ID '" & TransactionID.ToString & "'")
                End If
                ' Removed after a successful wait too, so the list only ever holds calls still in
                ' flight.
                SyncLock PendingRemoteFunctionCalls
                    PendingRemoteFunctionCalls.Remove(NewInfo)
                End SyncLock

                ' RPCException is only set by CancelPendingCalls or by NewDataReceived's error
                ' path; either one is rethrown to the caller.
                If NewInfo.RPCException Is Nothing Then
                    ' A reply whose first parameter decoded to Nothing, including the NOTHING
                    ' marker, ends here.
                    If NewInfo.StateObject Is Nothing Then
                        NewInfo.Dispose()
                        NewInfo = Nothing
                        Throw New CALVIZODataException("The remote server responded to the RPC, but no data was returned. The calling function was " & ParentName & " with transaction ID '" & TransactionID.ToString & "'")
                    End If
                    ' A bare CALVIZOException as the reply body is turned into a configuration
                    ' error carrying its message.
                    If TypeOf NewInfo.StateObject Is CALVIZOException Then
                        Throw New CALVIZOConfigurationException(DirectCast(NewInfo.StateObject, CALVIZOException).Message)
                    End If
                    NewInfo.FunctionName = Nothing
                    NewInfo.ResetEvent.Close()
                    NewInfo.ResetEvent = Nothing
                    ' DirectCast throws InvalidCastException if the reply's first parameter is not
                    ' a T; callers of functions without a result use Object as T.
                    FunctionReturn = DirectCast(NewInfo.StateObject, T)
                Else
                    Throw NewInfo.RPCException
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return FunctionReturn
        End Function

        ''' <summary>
        ''' Fails every pending call at once: each entry gets a CALVIZOGeneralException and its
        ''' event is set, so each waiting CallRemoteFuntion wakes and throws it. Entries stay in the
        ''' list; each caller removes its own.
        ''' </summary>
        Protected Sub CancelPendingCalls()
            ' RPC calls cannot selectively fail because the order of received packets is random. 
            ' Therefore if something fails, everything fails.
            SyncLock PendingRemoteFunctionCalls
                For Each t As RPCInfo In PendingRemoteFunctionCalls
                    t.RPCException = New CALVIZOGeneralException("A remote procedure call was cancelled because of an unknown communications error.")
                    t.ResetEvent.Set()
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Blocks until the server answers or DefaultRPCTimeout passes; the event name is the only
        ''' parameter sent.
        ''' </summary>
        Public Function SubscribeToOptionalEvent(ByVal EventName As String) As CALVIZOResponseObject(Of Object)
            Return CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("SubscribeToOptionalEvent", EventName)
        End Function

        Public Function UnSubscribeFromOptionalEvent(ByVal EventName As String) As CALVIZOResponseObject(Of Object)
            Return CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("UnSubscribeFromOptionalEvent", EventName)
        End Function

        ''' <summary>
        ''' Returns at once and runs the call on a BackgroundWorker; with no RunWorkerCompleted
        ''' handler attached, its reply and any exception go unseen.
        ''' </summary>
        Public Sub AsyncUnSubscribeFromOptionalEvent(ByVal EventName As String)
            Dim worker As New System.ComponentModel.BackgroundWorker
            AddHandler worker.DoWork, AddressOf AsyncUnsubWorker
            worker.RunWorkerAsync(EventName)
        End Sub

        ''' <summary>
        ''' Same remote call as UnSubscribeFromOptionalEvent, with the name taken from the worker's
        ''' argument.
        ''' </summary>
        Private Sub AsyncUnsubWorker(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("UnSubscribeFromOptionalEvent", CStr(e.Argument))
        End Sub

        Public Sub AsyncSubscribeToOptionalEvent(ByVal EventName As String)
            Dim worker As New System.ComponentModel.BackgroundWorker
            AddHandler worker.DoWork, AddressOf AsyncSubWorker
            worker.RunWorkerAsync(EventName)
        End Sub

        ''' <summary>
        ''' Same remote call as SubscribeToOptionalEvent, with the name taken from the worker's
        ''' argument.
        ''' </summary>
        Private Sub AsyncSubWorker(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("SubscribeToOptionalEvent", CStr(e.Argument))
        End Sub

        ''' <summary>
        ''' Decodes one whole frame: header fields at fixed offsets, then the payload after undoing
        ''' encryption or compression, then each parameter's type and XML. Replies complete the
        ''' matching pending call; events invoke a derived class's handlers.
        ''' </summary>
        Private Sub NewDataReceived(ByVal Sender As CommsV2.IConnection, ByVal NewDataBytes() As Byte) Handles _ClientConnection.NewDataReceived
            ' Only set for replies, so the catch below knows which waiting call to fail.
            Dim ReplyTransactionID As Int64? = Nothing
            Try
                BytesReceived += NewDataBytes.Length
                ' Need to validate we pass what version of message this it
                Dim MessageType As MessageType = NewDataBytes(3)
                Dim PayloadFormat As PayloadFormat = NewDataBytes(4)
                Dim DataPayLoadLength As UInt32 = CType(System.BitConverter.ToUInt32(NewDataBytes, 5), UInt32)
                Dim TransactionID As Int64 = CType(System.BitConverter.ToInt64(NewDataBytes, 9), Int64)
                If MessageType = CGCFv2.MessageType.FunctionReply_ServerToClient Then ReplyTransactionID = TransactionID

                ' 4 + 8 + 1 + 4 + 16 = 33: the payload begins right after the fixed header
                ' whatever format it uses.
                Dim DataPosition As Integer = 4 + 8 + 1 + 4 + 16
                Dim BufferLength As Long = NewDataBytes.Length

                ' Decrypt the data if required
                If PayloadFormat = PayloadFormat.EncryptedXML Then
                    ' The payload is exactly DataPayLoadLength bytes from offset 33; the trailing
                    ' checksum is not part of it.
                    Dim PayloadBuffer(DataPayLoadLength - 1) As Byte
                    Array.Copy(NewDataBytes, 33, PayloadBuffer, 0, PayloadBuffer.Length)

                    Dim ThisKey() As Byte = New Byte(23) {} ' Shared 24-byte key, set to the server's key
                    Dim ThisIV() As Byte = New Byte(7) {} ' Shared 8-byte IV, set to the server's IV

                    Dim DecryptedBytes() As Byte = TripleDES.Decrypt(PayloadBuffer, ThisKey, ThisIV)

                    ' The frame is rebuilt as header, plain payload and four trailing bytes, so
                    ' the reading below works the same for every format; the header's length field
                    ' still holds the transformed size but is not read again.
                    Dim NewByteArray(33 + DecryptedBytes.Length + 4 - 1) As Byte

                    Array.Copy(NewDataBytes, 0, NewByteArray, 0, 33)
                    Array.Copy(DecryptedBytes, 0, NewByteArray, 33, DecryptedBytes.Length)

                    NewDataBytes = NewByteArray
                ElseIf PayloadFormat = PayloadFormat.GZip Then
                    ' Same rebuild as the encrypted branch, with the decompressed bytes as the new
                    ' payload.
                    Dim PayloadBuffer(DataPayLoadLength - 1) As Byte
                    Array.Copy(NewDataBytes, 33, PayloadBuffer, 0, PayloadBuffer.Length)

                    Using ThisInputStream As MemoryStream = New System.IO.MemoryStream(PayloadBuffer)
                        Using ThisOutputStream As New MemoryStream
                            Using decompressionStream As New GZipStream(ThisInputStream, CompressionMode.Decompress)
                                ' The data is copied out inside the GZipStream's Using, before
                                ' ToArray reads the result.
                                decompressionStream.CopyTo(ThisOutputStream)
                            End Using
                            Dim DecompressedBytes As Byte() = ThisOutputStream.ToArray()
                            Dim NewByteArray(33 + DecompressedBytes.Length + 4 - 1) As Byte
                            Array.Copy(NewDataBytes, 0, NewByteArray, 0, 33)
                            Array.Copy(DecompressedBytes, 0, NewByteArray, 33, DecompressedBytes.Length)
                            NewDataBytes = NewByteArray
                        End Using
                    End Using
                End If

                ' The function name comes back with the same one-byte length prefix used when
                ' sending; it selects the pending call or the event below.
                Dim CallingServerNameLength As Byte = NewDataBytes(DataPosition)
                DataPosition += 1

                Dim CallingServerName As String = Encoding.UTF8.GetString(NewDataBytes, DataPosition, CallingServerNameLength)
                DataPosition += CallingServerNameLength

                ' Each parameter then has the layout the sender writes: 2-byte name length, type
                ' name, 4-byte XML length, XML.
                Dim ParamCount As Byte = NewDataBytes(DataPosition)
                DataPosition += 1

                Dim ArrayData() As Object
                If ParamCount > 0 Then
                    ReDim ArrayData(ParamCount - 1)

                    For i As Integer = 0 To ParamCount - 1
                        ' BitConverter reads in the machine's byte order, matching how the lengths
                        ' are written on send.
                        Dim TypeNameLength As UInt16 = System.BitConverter.ToUInt16(NewDataBytes, DataPosition)
                        DataPosition += 2

                        Dim TypeName As String = Encoding.UTF8.GetString(NewDataBytes, DataPosition, TypeNameLength)
                        DataPosition += TypeNameLength

                        Dim ObjectLength As UInt32 = System.BitConverter.ToUInt32(NewDataBytes, DataPosition)
                        DataPosition += 4

                        ' The NOTHING marker with zero length decodes to Nothing without touching
                        ' a serializer.
                        If TypeName = "NOTHING" And ObjectLength = 0 Then
                            ArrayData(i) = Nothing
                        Else
                            Dim ThisType As Type = Nothing

                            ' Add support for Lists
                            If TypeName.Contains("`") Then
                                ' Generic names arrive as the definition name followed by
                                ' colon-separated argument names. Example:
                                ' System.Collections.Generic.List`1:System.String splits into two
                                ' parts, so genericCount is 1; the name is cut to List`1, resolved
                                ' to the open List type, and System.String, not a collected type,
                                ' is found in the core library, giving List(Of String).
                                Dim typeGroup() As String = TypeName.Split(":".ToCharArray)
                                Dim genericCount As Integer = typeGroup.Length - 1
                                ' This is a generic type so we need to subscribe for one extra nest
                                TypeName = Mid(TypeName, 1, TypeName.IndexOf("`") + 2)
                                ' The cut keeps the backtick and one following character, so only
                                ' arities 1 to 9 stay intact. List`1 is resolved directly; any
                                ' other generic definition must be among the collected types.
                                If TypeName = "System.Collections.Generic.List`1" Then
                                    Dim listType As Type = Type.GetType("System.Collections.Generic.List`1")
                                    ThisType = listType ' This package fully supports this 'generic' type
                                Else
                                    ' A full scan without Exit For, so if two collected types
                                    ' share a full name the later one wins.
                                    For Each foundType As Type In Me.InterfaceTypes
                                        If foundType.FullName = TypeName Then
                                            ThisType = foundType
                                        End If
                                    Next
                                End If
                                ' Each colon-separated part is one flat type name, looked up first
                                ' among the collected types and then through
                                ' ResolveUnqualifiedTypeName.
                                Dim generics(genericCount - 1) As Type
                                For i2 As Integer = 1 To genericCount
                                    Dim genericType As Type = Nothing
                                    For Each foundType As Type In Me.InterfaceTypes
                                        If foundType.FullName = typeGroup(i2) Then
                                            genericType = foundType
                                        End If
                                    Next
                                    If genericType Is Nothing Then
                                        genericType = ResolveUnqualifiedTypeName(typeGroup(i2))
                                    End If
                                    generics(i2 - 1) = genericType
                                Next
                                Try
                                    ' Fails if the definition was not found, an argument is
                                    ' Nothing or the argument count does not fit; the wrapped
                                    ' error then reaches the outer catch and ends decoding of this
                                    ' frame.
                                    ThisType = ThisType.MakeGenericType(generics)
                                Catch ex2 As Exception
                                    Throw New Exception("Problem making generic type. Did you add assembly references to CALVIZO's known type libraries?", ex2)
                                End Try
                            Else
                                Dim interfaceType As Type = Nothing
                                For Each foundType As Type In Me.InterfaceTypes
                                    If foundType.FullName = TypeName Then
                                        interfaceType = foundType
                                    End If
                                Next
                                ' Names not among the collected types, such as System.String, are
                                ' tried in the core library and this assembly.
                                If interfaceType Is Nothing Then
                                    interfaceType = ResolveUnqualifiedTypeName(TypeName)
                                End If
                                ThisType = interfaceType
                            End If

                            ' An unresolved name ends decoding of this frame here.
                            If ThisType Is Nothing Then
                                Throw New CALVIZOConfigurationException("A parameter was passed from a CALVIZO Client whose type could not be resolved. The passed type name is: " & TypeName)
                            End If

                            ' Holds the parameter's XML text, exactly ObjectLength UTF-8 bytes.
                            Dim ParamJson As String = Encoding.UTF8.GetString(NewDataBytes, DataPosition, ObjectLength)
                            DataPosition += ObjectLength

                            Dim XMLSerializer As XmlSerializer
                            ' Matches only when the decoded type is itself a registered base
                            ' response type, such as CALVIZOResponseObject(Of Animal) in the
                            ' Connect example.
                            Dim extension As GenericSerExtension = (From x In DerivedGenericMaps Where x.BaseObjectType.FullName = ThisType.FullName).FirstOrDefault

                            Using StringReader As StringReader = New IO.StringReader(ParamJson)
                                ' Prefers the shared serializer from GenerateSerializers; if that
                                ' pool-thread job has not reached this map yet, an equivalent one
                                ' is built from the same union of derived types; any other type
                                ' gets a plain serializer with no extra types.
                                If Not extension Is Nothing AndAlso Not extension.SerializerInstance Is Nothing Then
                                    XMLSerializer = extension.SerializerInstance
                                ElseIf Not extension Is Nothing AndAlso extension.SerializerInstance Is Nothing Then
                                    Dim thisList As New List(Of Type)
                                    For Each x As GenericSerExtension In DerivedGenericMaps
                                        thisList.AddRange(x.DerivedObjects)
                                    Next
                                    ' Stored so later frames reuse it; GenerateSerializers may
                                    ' still replace it with an equivalent instance.
                                    XMLSerializer = New XmlSerializer(ThisType, thisList.ToArray)
                                    extension.SerializerInstance = XMLSerializer
                                Else
                                    ' Types with no map get a new serializer for every parameter
                                    ' decoded.
                                    XMLSerializer = New XmlSerializer(ThisType)
                                End If

                                ArrayData(i) = XMLSerializer.Deserialize(StringReader)
                            End Using
                        End If
                    Next

                Else
                    ' With zero parameters ArrayData stays Nothing: events then fire with no
                    ' arguments, and a reply has no first element, so reading it throws and the
                    ' catch fails the waiting call.
                    ArrayData = Nothing
                End If

                ' Get the properties field associated with the function call
                If MessageType = CGCFv2.MessageType.FunctionReply_ServerToClient Then
                    ' A reply must match both the function name and the transaction ID, and only
                    ' its first decoded parameter becomes the call's result; with no match, for
                    ' example after a timeout, the reply is dropped.
                    SyncLock PendingRemoteFunctionCalls
                        For Each x As RPCInfo In PendingRemoteFunctionCalls
                            If x.FunctionName = CallingServerName And x.TransactionID = TransactionID Then
                                x.StateObject = ArrayData(0)
                                x.ResetEvent.Set()
                                Exit For
                            End If
                        Next
                    End SyncLock
                ElseIf MessageType = CGCFv2.MessageType.Event_ServerToClient Then
                    ' Get the event field specified by the event name
                    Dim EventField As FieldInfo = Me.GetType.GetField(CallingServerName & "Event", BindingFlags.NonPublic Or BindingFlags.Instance)
                    ' Visual Basic keeps each declared event's handlers in a private instance
                    ' field named after the event plus Event. The lookup searches only the
                    ' non-public instance fields of the runtime type of Me, so the event must be
                    ' declared on that derived class; unknown names are ignored.
                    If EventField IsNot Nothing Then
                        ' We have an event to fire, create a new thread and fire it
                        Dim args As New FireEventArgs With {
                            .Delegates = CType(EventField.GetValue(Me), MulticastDelegate),
                            .Arguments = ArrayData
                        }
                        ' Each event gets its own new thread so a slow handler does not hold up
                        ' reading later frames; events fired close together may therefore run in
                        ' any order.
                        Dim thread As New Thread(AddressOf FireEventCallback) With {
                            .Name = "CALVIZO Event Thread"
                        }
                        thread.Start(args)
                    End If
                End If
            Catch ex As Exception
                ' A decoding error in a reply wakes the call with that transaction ID, matched by
                ' ID alone, with a CALVIZOGeneralException carrying the message; errors in event
                ' frames are dropped.
                If ReplyTransactionID.HasValue Then
                    SyncLock PendingRemoteFunctionCalls
                        For Each x As RPCInfo In PendingRemoteFunctionCalls
                            If x.TransactionID = ReplyTransactionID.Value Then
                                x.RPCException = New CALVIZOGeneralException("A remote procedure call reply could not be read: " & ex.Message)
                                x.ResetEvent.Set()
                                Exit For
                            End If
                        Next
                    End SyncLock
                End If
            End Try

        End Sub

        ' Resolves a plain type name against the core library and this assembly only
        Private Function ResolveUnqualifiedTypeName(ByVal name As String) As Type
            ' Names with a comma look assembly-qualified and are refused; others are tried in the
            ' assembly that defines Object, then in the executing assembly, which is this one.
            ' Example: System.String resolves in the first.
            If String.IsNullOrEmpty(name) OrElse name.Contains(",") Then Return Nothing
            Dim found As Type = GetType(Object).Assembly.GetType(name)
            If found Is Nothing Then found = Assembly.GetExecutingAssembly().GetType(name)
            Return found
        End Function

        ' Will callback calls into the user thread to protect against remote cross threading errors
        Private Sub FireEventCallback(ByVal state As Object)
            ' Runs on the thread started in NewDataReceived, not on any UI thread, so handlers
            ' that touch UI must marshal the call themselves.
            Dim args As FireEventArgs = CType(state, FireEventArgs)
            Dim InvokeList As MulticastDelegate = args.Delegates
            Dim invokeObjects As Object() = args.Arguments
            ' Nothing when the event has no handlers attached, in which case nothing is invoked.
            If Not InvokeList Is Nothing Then
                For Each d In InvokeList.GetInvocationList()
                    Try
                        ' Each handler is invoked separately and its exceptions, including a
                        ' mismatched argument count, are swallowed so the remaining handlers still
                        ' run.
                        d.Method.Invoke(d.Target, invokeObjects)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End Sub

        ''' <summary>
        ''' Handles every status change of the connection: raises StatusChanged first, then fails
        ''' all pending calls whenever the new status is not Connected, then starts or stops the
        ''' keep-alive timer.
        ''' </summary>
        Private Sub ConnStatusChange(ByVal Sender As CommsV2.IConnection, ByVal NewStatus As CommsV2.ConnectionStatus) Handles _ClientConnection.StatusChanged
            RaiseEvent StatusChanged(Me)
            If NewStatus <> CommsV2.ConnectionStatus.Connected Then CancelPendingCalls() ' No connection, so dump all function calls as nothing

            ' Code up the CALVIZO keep alive option to send a ping every X seconds to prevent the call ending
            If Me.CALVIZOKeepAliveActive = True Then
                If NewStatus = CommsV2.ConnectionStatus.Connected Then
                    ' The Enabled check keeps a repeated Connected status from restarting the
                    ' timer.
                    If CALVIZOKeepAliveTimer.Enabled = False Then
                        ' 5000 ms interval; each tick's Ping may wait up to 10000 ms, so with a
                        ' slow server two pings can be in flight at once.
                        CALVIZOKeepAliveTimer.Interval = 5000
                        ' 5 second connection time
                        CALVIZOKeepAliveTimer.Start()
                    End If
                Else
                    ' Any status other than Connected stops the pings until the connection is
                    ' back.
                    CALVIZOKeepAliveTimer.Stop()
                End If
            End If
        End Sub

        '########################################################################################################################################
        '# Name     : KeepAliveTimerElapsed                                                                                                 #
        '# Inputs   : Timer Sgender, event args                                                                                              #
        '# Returns  : None                                                                                                                   #
        '# Comments : Will send a ping every five seconds to keep the connection to the server established                                 #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '########################################################################################################################################

        Private Sub KeepAliveTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles CALVIZOKeepAliveTimer.Elapsed
            ' Ping failures, including timeouts and a dropped connection, are swallowed; lost
            ' connections are handled through ConnStatusChange.
            Try
                Ping()
            Catch ex As Exception

            End Try
        End Sub

        '########################################################################################################################################
        '# Name     : Ping                                                                                                                  #
        '# Inputs   : none                                                                                                                   #
        '# Returns  : Should return nothing                                                                                                  #
        '# Comments : Pings the remote server to keep the connection alive. Also used for the test case                                     #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '########################################################################################################################################

        Public Function Ping() As CALVIZOResponseObject(Of Object)
            ' CallRemoteFuntion strips the CALVIZOCustomTimeout, so Ping sends no parameters and
            ' waits 10 seconds.
            Return CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("Ping", New CALVIZOCustomTimeout() With {.CustomTimeout = 10000})
        End Function

        ''' <summary>
        ''' Cuts as many complete frames as the buffer holds. Bytes before a prefix are discarded; a
        ''' frame is taken only when its 33-byte header, declared payload and 4 checksum bytes are
        ''' all present, otherwise the rest is returned in RemainingBuffer for the next pass.
        ''' Example: a header declaring 100 bytes needs 137 buffered bytes.
        ''' </summary>
        Private Function ParseCGCFv2(ListByteBuffer As List(Of Byte)) As BufferSearchReturnData
            Dim ReturnData As New BufferSearchReturnData
            While ListByteBuffer.Count > 0
                ' Fewer than three bytes cannot be tested for the prefix, so they are kept.
                If ListByteBuffer.Count < 3 Then
                    ReturnData.RemainingBuffer = ListByteBuffer
                    Return ReturnData
                Else
                    ' Search for the unique prefix
                    Dim NoFunctionCall As Boolean = True

                    While NoFunctionCall = True
                        If ListByteBuffer.Count < 3 Then
                            ReturnData.RemainingBuffer = ListByteBuffer
                            Return ReturnData
                        Else
                            If ListByteBuffer(0) = &HAA And ListByteBuffer(1) = &H44 And ListByteBuffer(2) = &H12 Then
                                NoFunctionCall = False
                            Else
                                ' Resynchronises after stray bytes by dropping one byte at a time
                                ' until the prefix is at the front.
                                ListByteBuffer.RemoveAt(0)
                            End If
                        End If
                    End While
                    ' Second pass
                    If ListByteBuffer.Count < 33 Then
                        ' A partial header is kept whole, prefix included, so the next pass starts
                        ' on the prefix again.
                        ReturnData.RemainingBuffer = ListByteBuffer
                        Return ReturnData
                    Else
                        Dim ByteArray() As Byte = ListByteBuffer.ToArray
                        ' Payload length from offset 5, the same field NewDataReceived reads.
                        Dim DataLength As UInt32 = System.BitConverter.ToUInt32(ByteArray, 5)

                        ' Compared as Long so a large declared length cannot overflow the sum.
                        If ListByteBuffer.Count < (33 + CType(DataLength, Long) + 4) Then
                            ReturnData.RemainingBuffer = ListByteBuffer
                            Return ReturnData
                        Else
                            Dim ValidCall(33 + CType(DataLength, Integer) + 4 - 1) As Byte
                            Array.Copy(ByteArray, 0, ValidCall, 0, ValidCall.Length)
                            ReturnData.FoundStrings.Add(ValidCall)
                            ' The frame is removed and the loop continues with any bytes after it.
                            ListByteBuffer.RemoveRange(0, ValidCall.Length)
                        End If
                    End If
                End If
            End While
            Return ReturnData
        End Function

        ''' <summary>
        ''' Byte-wise checksum starting from zero with no final inversion: for each byte, the
        ''' running value's low eight bits are combined with the byte by Xor, passed through
        ''' CRC32Value, and combined with the running value shifted right by eight. The result is
        ''' four bytes in BitConverter's machine order.
        ''' </summary>
        Private Function CalculateBlockCRC32(InputBuffer() As Byte) As Byte()
            Dim ulCRC As UInt32 = 0UI
            Dim TempCRC As UInt32 = 0UI
            For Counter As Integer = 0 To InputBuffer.Length - 1
                Dim ulTemp1 As UInt32 = CType(((ulCRC >> 8) And &HFFFFFFUI), UInt32)
                TempCRC = CRC32Value(CType((ulCRC Xor InputBuffer(Counter)) And &HFFUI, UInt32))
                ulCRC = CType(ulTemp1 Xor TempCRC, UInt32)
            Next
            Return System.BitConverter.GetBytes(ulCRC)
        End Function

        ''' <summary>
        ''' Runs exactly eight one-bit steps, counting i down from 8 to 1: each shifts right by one
        ''' and, when the bit shifted out was 1, combines the result with the constant by Xor.
        ''' </summary>
        Private Function CRC32Value(ulCRC As UInt32) As UInt32
            Dim i As Integer = 0
            i = CType(CType(8, Integer), Integer)

            Do
                Dim ValueComparer As UInt32 = CType((ulCRC And 1UI), UInt32)
                If ValueComparer <> 0 Then
                    ulCRC = CType(((ulCRC >> 1) And &H7FFFFFFFUI) Xor &HEDB88320UI, UInt32)
                Else
                    ulCRC = CType(((ulCRC >> 1) And &H7FFFFFFFUI), UInt32)
                End If

                i -= 1
            Loop While (i >= 1)
            Return ulCRC

        End Function

        '########################################################################################################################################
        '# Name     : GetResponse                                                                                                           #
        '# Inputs   : Function Name, parameter list                                                                                          #
        '# Returns  : Returns a Response object of the return type of the function                                                            #
        '# Comments : Simplifies the process of getting a response into one function                                                          #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '########################################################################################################################################

        Protected Overridable Function GetResponse(Of T)(ByVal funcName As String, ByVal ParamArray params() As Object) As T
            ' Unwraps a CALVIZOResponseObject(Of T): returns Response when no remote exception
            ' came back, otherwise rebuilds the remote exception with GetResponseException and
            ' throws it. Configuration, data and timeout errors are rethrown as caught; other
            ' exception types pass through unchanged.
            Dim FunctionError As Exception = Nothing

            Try
                ' params is passed on as the ParamArray, so a CALVIZOCustomTimeout among them
                ' still sets the timeout.
                Dim FunctionResponse As CALVIZOResponseObject(Of T) = CallRemoteFuntion(Of CALVIZOResponseObject(Of T))(funcName, params)
                ' Ex carries the serialized remote exception; when it is set, Response is not
                ' used.
                If FunctionResponse.Ex IsNot Nothing Then
                    ' There was an exception, so figure out what it is
                    FunctionError = GetResponseException(FunctionResponse.Ex)
                Else
                    Return FunctionResponse.Response
                End If
            Catch ex As CALVIZOConfigurationException
                FunctionError = ex
            Catch ex As CALVIZODataException
                FunctionError = ex
            Catch ex As CALVIZOTimeoutException
                FunctionError = ex
            End Try

            ' If the code gets here, an exception occured. So throw it.
            If FunctionError IsNot Nothing Then Throw FunctionError

        End Function


        '########################################################################################################################################
        '# Name     : GetResponseException                                                                                                  #
        '# Inputs   : Exception object (or CALVIZO Exception object) that was sent back on error                                                #
        '# Returns  : Exception object that is two deep: The top level is the base-most exception received.                                  #
        '#            The second exception layer is the Exception of the inner exception                                                    #
        '# Comments : Allows a developer to create regular exceptions in their code and trap them on the client-side                        #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '#                                                                                                                                  #
        '########################################################################################################################################

        Protected Overridable Function GetResponseException(ex As CALVIZOException) As Exception
            ' Recreates up to two levels of the remote exception: if ExceptionType names a type
            ' Type.GetType finds that derives from Exception, an instance is made through its
            ' (message) or (message, inner) constructor. Example: System.ArgumentException with no
            ' inner gives a new ArgumentException with the remote message.
            Try
                ' Using the passed exception class, look at the exception type fullname and create the exception
                If ex.ExceptionType <> "" Then
                    ' Type.GetType only finds names that are assembly-qualified or live in the
                    ' core library or this assembly; anything else gives Nothing and ends in the
                    ' fallback below.
                    Dim OuterType As Type = Type.GetType(ex.ExceptionType)
                    If OuterType IsNot Nothing AndAlso GetType(Exception).IsAssignableFrom(OuterType) Then
                        If ex.InnerException Is Nothing Then
                            ' A type without a matching constructor makes CreateInstance throw,
                            ' which the catch turns into the fallback.
                            Dim ReturnException As Exception = Activator.CreateInstance(OuterType, ex.Message)
                            Return ReturnException
                        Else
                            ' If the inner type cannot be resolved, the outer one is not built
                            ' either and the fallback is used.
                            Dim InnerType As Type = Type.GetType(ex.InnerException.ExceptionType)
                            If InnerType IsNot Nothing AndAlso GetType(Exception).IsAssignableFrom(InnerType) Then
                                Dim InnerException As Exception = Activator.CreateInstance(InnerType, ex.InnerException.Message)
                                Dim OuterException As Exception = Activator.CreateInstance(OuterType, ex.Message, InnerException)
                                Return OuterException
                            End If
                        End If
                    End If
                End If
            Catch ex3 As Exception
                ' Something is out of whack, so do nothing and pass the buck
            End Try
            ' If we get here, there's an exception, but we don't know what it is
            If ex.InnerException Is Nothing Then
                ' The fallback keeps the messages and at most one inner level, but every exception
                ' becomes a plain Exception.
                Return New Exception(ex.Message)
            Else
                Return New Exception(ex.Message, New Exception(ex.InnerException.Message))
            End If
        End Function
    End Class
End Namespace
