Imports ixdeMex.Framework.CALVIZO
Imports System.Reflection
Imports System.Text
Imports System.Xml.Serialization
Imports System.IO
Imports ixdeMex.Framework.Comms

Namespace CALVIZO
    ''' <summary>
    ''' A class to provide basic machinery and structure for a CALVIZO server.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class CALVIZOServerBase
        Inherits CGCFMTCPServer

        Private ActiveWorkers As IList(Of System.ComponentModel.BackgroundWorker) = New List(Of System.ComponentModel.BackgroundWorker)

        ''' <summary>
        ''' Provides a pre-defined method for handling messages from a connected client.
        ''' </summary>
        ''' <param name="Connection">The connection from which the message came from.</param>
        ''' <param name="NewSentenceBytes">The bytestring comprising a complete message.</param>
        ''' <remarks>The implemented version of this class will create a new backgroundworker as suggested in CALVIZO.</remarks>
        Protected Overrides Sub NewDataReceived(ByVal Connection As Comms.IMTCPConnection, ByVal NewSentenceBytes() As Byte)
            Try
                Dim Args As WorkerStartupArgs = New WorkerStartupArgs() With {.Conn = Connection, .Data = NewSentenceBytes}
                Dim MySentenceWorker As System.ComponentModel.BackgroundWorker = New System.ComponentModel.BackgroundWorker()
                AddHandler MySentenceWorker.DoWork, AddressOf ProcessReceivedData
                MySentenceWorker.RunWorkerAsync(Args)
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Processes data received from a connected client to determine if there is an incoming function call.
        ''' </summary>
        ''' <param name="Sender">The object calling this delegate, required by the MS server side classes</param>
        ''' <param name="e">Arguments passed inside of a single class that maintains state between calls of this delegate.
        ''' When this class calls it though, it will always expect to receive a WorkerStartupArgs class as defined below.</param>
        ''' <remarks>Classes that inherit this class must keep in mind that their methods are called by the clients by name.
        ''' </remarks>
        Private Sub ProcessReceivedData(ByVal Sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            'Receive the dedicated connection, and recreate the message.

            Dim StartupArgs As WorkerStartupArgs = CType(e.Argument, WorkerStartupArgs)
            Dim Connection As IMTCPConnection = StartupArgs.Conn
            Dim Data() As Byte = StartupArgs.Data
            Try
                Dim SentenceString As String = ASCIIEncoding.ASCII.GetString(Data, 0, Data.Length)
                Dim SentenceComponents() As String = Split(Mid(SentenceString, 4, SentenceString.Length - 6), "|!!|")
                Dim Args() As Object = Nothing
                If SentenceComponents.Count > 2 Then
                    ReDim Args(0 To (SentenceComponents.Count - 3))
                    For Index As Integer = 2 To SentenceComponents.Count - 1
                        If SentenceComponents(Index) <> "" Then
                            Dim FullTypeComponents() As String = Split(SentenceComponents(Index), "|$$|")
                            Dim ParamType As Type = Type.GetType(FullTypeComponents(0))
                            If ParamType IsNot Nothing AndAlso Not IsDeclaredParameterType(SentenceComponents(0), ParamType) Then ParamType = Nothing
                            If ParamType Is Nothing Then
                                Throw New Exception("A parameter was passed from a CALVIZO Client whose type could not be resolved. The passed type name is: " & FullTypeComponents(0))
                            Else
                                Using Reader As StringReader = New StringReader(FullTypeComponents(1))
                                    Dim ParamSerializer As XmlSerializer = New XmlSerializer(ParamType)
                                    Args(Index - 2) = ParamSerializer.Deserialize(Reader)
                                End Using
                            End If
                        Else
                            Args(Index - 2) = Nothing
                        End If
                    Next
                End If

                'Retrieve the method name
                Dim MethodName As String = SentenceComponents(0)
                Dim TransactionID As Int64 = CType(SentenceComponents(1), Int64)

                'Check if this function actually exists in the memory space of this class
                Dim LocalMethod As MethodInfo = Me.GetType.GetMethod(MethodName, BindingFlags.Public Or BindingFlags.Instance)
                If LocalMethod Is Nothing OrElse Not LocalMethod.DeclaringType.IsSubclassOf(GetType(CGCFMTCPServer)) Then
                    Throw New Exception("A local (server side) method could not be found for the remotely called method. Method name: " & MethodName)
                End If

                'Execute the function from the passed arguments if possible
                Dim MethodResponse As Object = Nothing


                'I am starting to think I have a weird way of doing my RPC stuff between the client and server.
                If LocalMethod.ContainsGenericParameters = False Then
                    'Not generic, can call very simply
                    'Some local, non generic functions may explicitly need the connection
                    If MethodName = "SubscribeToOptionalEvent" Then
                        'The required data was passed to this method 
                        ReDim Preserve Args(0 To Args.Length)
                        Args(Args.Length - 1) = Connection
                        MethodResponse = LocalMethod.Invoke(Me, Args)
                    ElseIf MethodName = "UnSubscribeFromOptionalEvent" Then
                        ReDim Preserve Args(0 To Args.Length)
                        Args(Args.Length - 1) = Connection
                        MethodResponse = LocalMethod.Invoke(Me, Args)
                    Else
                        MethodResponse = LocalMethod.Invoke(Me, Args)
                    End If

                Else
                    'The local version is generic. How to handle this?...
                    'First, get type of last object in Args
                    Dim ArgType As Type = Nothing
                    Dim GenericMethod As MethodInfo = Nothing
                    If Args(Args.Length - 1) Is Nothing Then
                        'Adding support for if the last element in the array is nothing because the object passed was nothing of whatever object to be the argument of the generic
                        GenericMethod = LocalMethod.MakeGenericMethod(New Object().GetType)
                    Else
                        ArgType = Args(Args.Length - 1).GetType

                        'Now make generic method based on it.
                        GenericMethod = LocalMethod.MakeGenericMethod(ArgType)
                    End If


                    'Call and continue
                    MethodResponse = GenericMethod.Invoke(Me, Args)
                    LocalMethod = GenericMethod


                End If

                'Package the response for sending over the connection that requested it by serializing it and setting it up.
                Dim ReturnValueTypeName As String = LocalMethod.ReturnType.AssemblyQualifiedName

                Using Writer As StringWriter = New StringWriter(New StringBuilder)
                    Dim ReturnSerializer As XmlSerializer = New XmlSerializer(LocalMethod.ReturnType)
                    ReturnSerializer.Serialize(Writer, MethodResponse)
                    Dim SerializedObject As String = Writer.ToString
                    Dim FullSentence As String = ">->" & CStr(CInt(3)) & "|**|" & LocalMethod.Name & "|**|" & TransactionID.ToString & "|**|" & ReturnValueTypeName & "|$$|" & SerializedObject & "<-<"
                    Connection.Send(FullSentence)

                End Using

            Catch ex As Exception
                Try
                    'We should try to send back an exception. The caller should wrap it in a system.exception and throw it
                    Dim SentenceString As String = ASCIIEncoding.ASCII.GetString(Data, 0, Data.Length)
                    Dim SentenceComponents() As String = Split(Mid(SentenceString, 4, SentenceString.Length - 6), "|!!|")
                    Dim MethodName As String = SentenceComponents(0)
                    Dim TransactionID As Int64 = CType(SentenceComponents(1), Int64)
                    Dim LocalMethod As MethodInfo = Me.GetType.GetMethod(MethodName, BindingFlags.Instance Or BindingFlags.Public)
                    If LocalMethod.ContainsGenericParameters Then
                        LocalMethod = LocalMethod.MakeGenericMethod(New Object().GetType)
                    End If
                    Dim ReturnValueTypeName As String = LocalMethod.ReturnType.AssemblyQualifiedName

                    Using Writer As StringWriter = New StringWriter(New StringBuilder)
                        Dim ReturnSerializer As XmlSerializer = New XmlSerializer(LocalMethod.ReturnType)
                        ReturnSerializer.Serialize(Writer, Nothing)
                        Dim SerializedObject As String = Writer.ToString
                        Dim FullSentence As String = ">->" & CStr(CInt(3)) & "|**|" & LocalMethod.Name & "|**|" & TransactionID.ToString & "|**|" & ReturnValueTypeName & "|$$|" & SerializedObject & "<-<"
                        Connection.Send(FullSentence)

                    End Using
                Catch ex2 As Exception
                    'Just allow it to fail completely
                    Console.WriteLine("The first attempt at responding to a CALVIZO call failed. A second attempt was made to notify the client of an issue, but this attempt failed as well.")
                End Try

            End Try

        End Sub

        Private Function IsDeclaredParameterType(ByVal MethodName As String, ByVal ParamType As Type) As Boolean
            Return Me.GetType.GetMethods(BindingFlags.Public Or BindingFlags.Instance).Any(Function(m) m.Name = MethodName AndAlso m.GetParameters.Any(Function(p) p.ParameterType.IsAssignableFrom(ParamType)))
        End Function

        ''' <summary>
        ''' This method allows clients to subscribe to optional events by their unique name. This locally tags the connection with a list of strings to indicate its subscriptions.
        ''' </summary>
        ''' <param name="OptionalEventName"></param>
        ''' <param name="Connection"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SubscribeToOptionalEvent(ByVal OptionalEventName As String, ByVal Connection As IMTCPConnection) As CALVIZOResponseObject(Of Object)
            Try
                Dim SubscriptionList As List(Of String) = TryCast(Connection.Tag, List(Of String))
                If SubscriptionList Is Nothing Then
                    SubscriptionList = New List(Of String)
                Else
                    SubscriptionList = New List(Of String)(SubscriptionList)
                End If
                If SubscriptionList.Contains(OptionalEventName) = False Then
                    SubscriptionList.Add(OptionalEventName)
                End If
                Connection.Tag = SubscriptionList

                Return New CALVIZOResponseObject(Of Object)

            Catch ex As Exception
                Return New CALVIZOResponseObject(Of Object) With {.ExMessage = ex.Message}
            End Try

        End Function

        Public Function UnSubscribeFromOptionalEvent(ByVal OptionalEventName As String, ByVal Connection As IMTCPConnection) As CALVIZOResponseObject(Of Object)
            Try
                Dim SubscriptionList As List(Of String) = TryCast(Connection.Tag, List(Of String))
                If SubscriptionList Is Nothing Then
                    Throw New Exception("Subscription wasn't active")
                End If
                If SubscriptionList.Contains(OptionalEventName) = False Then
                    Throw New Exception("Subscription wasn't active")
                End If
                SubscriptionList = New List(Of String)(SubscriptionList)
                SubscriptionList.Remove(OptionalEventName)
                Connection.Tag = SubscriptionList

                Return New CALVIZOResponseObject(Of Object)

            Catch ex As Exception
                Return New CALVIZOResponseObject(Of Object) With {.ExMessage = ex.Message}
            End Try

        End Function

        Public Function Ping() As CALVIZOResponseObject(Of Object)
            Return New CALVIZOResponseObject(Of Object)
        End Function

        ''' <summary>
        ''' This will fire a remote event in accord with the protocol established in this Framework.
        ''' </summary>
        ''' <param name="EventName">The name of the remote object to be invoked</param>
        ''' <param name="Params">The parameters to pass to the remote client that corresponds to the event that is being fired</param>
        ''' <remarks></remarks>
        Protected Sub FireRemoteEvent(ByVal EventName As String, ByVal ParamArray Params() As Object)

            'The protocol I have decided to go with is
            ' > > | (MessageID; ex. 3) |**| (TransactionID; 0 for all events) |**| (EventName) |**| (Parameter 1) |$$|(Parameter 2) |$$| (Parameter #) etc. <- <


            'For Each connection established
            If Me.Connections.Count >= 1 Then
                Try

                    'Create the first part of the message
                    Dim Message As String = ""

                    'Assuming there are parameters
                    If Params IsNot Nothing Then
                        'Assuming that in the array, there may be objects that are Nothing valued
                        'Write so Nothing values are handled properly (they are just an empty space between the blocking chars)
                        'Handles the rest
                        For Each ItemInParams As Object In Params
                            If ItemInParams IsNot Nothing Then
                                Using Writer As StringWriter = New StringWriter(New StringBuilder)
                                    Dim ParamSerializer As XmlSerializer = New XmlSerializer(ItemInParams.GetType)
                                    ParamSerializer.Serialize(Writer, ItemInParams)
                                    Dim SerializedObject As String = Writer.ToString
                                    Dim FullSentence As String = "|**|" & ItemInParams.GetType.AssemblyQualifiedName & "|$$|" & SerializedObject
                                    Message = Message & FullSentence
                                End Using
                            Else
                                'Just add the blocking char
                                Message = Message & "|**|"
                            End If
                        Next
                    End If

                    For Each Connection As IMTCPConnection In Me.Connections
                        'If the connection has a tag, and the remote event is optional
                        If Mid(EventName, 1, 8) = "optional" Then
                            'Check if the subscription list has that event name on it
                            If Connection.Tag IsNot Nothing Then
                                Dim SubscriptionList As List(Of String) = CType(Connection.Tag, List(Of String))
                                For Each Sub1 As String In SubscriptionList

                                    'If the subscription list has that event name on it, send it to the client
                                    If Sub1 = EventName Then
                                        Try
                                            Connection.Send(">->" & CStr(CInt(4)) & "|**|" & EventName & "|**|0" & Message & "<-<")
                                        Catch ex As Exception
                                            'Allow this to fail silently
                                        End Try
                                    End If
                                Next
                            End If
                        Else
                            'Not optional
                            Try
                                Connection.Send(">->" & CStr(CInt(4)) & "|**|" & EventName & "|**|0" & Message & "<-<")
                            Catch ex As Exception
                                'Allow this to fail silently
                            End Try

                        End If
                    Next

                Catch ex As Exception
                    'Just fail silently
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Satisfies the requirement of the interface for the CGCFMTCPServer Class.
        ''' </summary>
        ''' <param name="ChangedConnection"></param>
        ''' <param name="NewStatus"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub ConnectionStatusChanged(ByVal ChangedConnection As Comms.IMTCPConnection, ByVal NewStatus As ConnectionStatus)

        End Sub

        Private Class WorkerStartupArgs

            Public Property Conn As IMTCPConnection

            Public Property Data As Byte()

        End Class

    End Class
End Namespace
