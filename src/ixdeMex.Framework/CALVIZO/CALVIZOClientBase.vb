Option Explicit On

Imports ixdeMex.Framework.Comms
Imports ixdeMex.Framework.Core

Imports System.Reflection
Imports System.Threading
Imports ixdeMex.Framework.CGCFv2

Namespace CALVIZO


''' <summary>
''' Sends calls framed as "&gt;-&gt;" name "|!!|" transaction ID and parameters "&lt;-&lt;", and
''' matches each reply to its waiting caller by function name and transaction ID.
''' </summary>
Public Class CALVIZOClientBase

#Region "Events"
	Public Delegate Sub StatusChangedEventHandler(sender As CALVIZOClientBase)
	Public Event StatusChanged As StatusChangedEventHandler

	Public Delegate Sub TransactionCountChangedEventHandler(sender As CALVIZOClientBase)
	Public Event TransactionCountChanged As TransactionCountChangedEventHandler
#End Region

#Region "Properties"

	''' <summary>
	''' Counts both calls sent and messages received; every change raises TransactionCountChanged on
	''' the thread making it.
	''' </summary>
	Public Property TransactionCounter As Long
		Get
			Return _TransactionCounter
		End Get
		Private Set(value As Long)
			_TransactionCounter = value

			RaiseEvent TransactionCountChanged(Me)
		End Set
	End Property
	Private _TransactionCounter As Long

	Public ReadOnly Property Status As ConnectionStatus
		Get
			Return ClientConnection.Status
		End Get
	End Property

	Public Property DefaultRPCTimeout As Integer
		Get
			Return _DefaultRPCTimeout
		End Get
		Private Set(value As Integer)
			_DefaultRPCTimeout = value
		End Set
	End Property
	Private _DefaultRPCTimeout As Integer = 30000 'ms

	Private WithEvents _ClientConnection As IClientConnection
	Private ReadOnly Property ClientConnection() As IClientConnection
		Get
			Return _ClientConnection
		End Get
	End Property

	''' <summary>
	''' Shared between calling threads and the receive handler, so it is always locked before use.
	''' </summary>
	Private ReadOnly Property PendingRemoteFunctionCalls As New List(Of RPCInfo)

	''' <summary>
	''' Random is not thread-safe, hence TransactionIDLocker.
	''' </summary>
	Private TransactionIDGenerator As New Random
	Private TransactionIDLocker As New Object
	Private CALVIZOKeepAliveActive As Boolean = False

	Private WithEvents CALVIZOKeepAliveTimer As New Timers.Timer

#End Region

#Region "Operational Methods"

	Private Class FireEventArgs
		Public Property Delegates As MulticastDelegate
		Public Property Arguments As Object()
	End Class

	Public Sub Connect(ByVal ConnectionPluginName As String, ByVal ConnectionSettings As IClientSettings, Optional ByVal CALVIZOKeepAlive As Boolean = False)
		CALVIZOKeepAliveActive = CALVIZOKeepAlive

		'Load the proper plugin
		_ClientConnection = PluginFactory.GetPluginInstance(Of IClientConnection)(ConnectionPluginName)

		' These delimiters must match the framing built in CallRemoteFuntion and the
		' three-character strip in NewDataReceived. The caller's settings object is changed.
		ConnectionSettings.CustomParsingDelimiters = New ComDelimiters(">->", "<-<", 0)

		'Attempt to connect
		ClientConnection.Connect(ConnectionSettings)
	End Sub

	Public Sub Close()
		_ClientConnection.Close()
		_ClientConnection = Nothing
	End Sub

	''' <summary>
	''' Blocks until the reply arrives, the timeout passes or the call is cancelled. Any exception
	''' inside the Try, a timeout included, also cancels every other pending call.
	''' </summary>
	Protected Function CallRemoteFuntion(Of T)(ByVal ParentName As String, ParamArray Params() As Object) As T

		'First check the connection status
		If ClientConnection.Status <> ConnectionStatus.Connected Then
			' Thrown before the Try, so other pending calls are not cancelled.
			Throw New Exception("Error: You do not have a valid connection to the server. Please try again later.")
		End If

		'Get/set custom timeout (for this call)
		Dim TimeoutToUse As Integer = DefaultRPCTimeout

		'Generate the string to send
		Try

			Dim DataToSendStr As String = ""

			'Serialize and generate parameters
			If Params IsNot Nothing Then
				' A CALVIZOCustomTimeout is consumed here and not sent; if several are passed, the
				' last one wins.
				For Each DataToSend As Object In Params
					If DataToSend IsNot Nothing Then
						'See if it's a custom timeout
						If TypeOf DataToSend Is CALVIZOCustomTimeout Then
							'We should use this timeout instead of the default
							TimeoutToUse = DirectCast(DataToSend, CALVIZOCustomTimeout).CustomTimeout
						Else
							Dim ser As New System.Xml.Serialization.XmlSerializer(DataToSend.GetType)
							Dim sw As New IO.StringWriter(New System.Text.StringBuilder)
							ser.Serialize(sw, DataToSend)
							Dim serData As String = sw.ToString()

							' Each value goes out as "|!!|" type name "|$$|" XML, so the receiver
							' can resolve the type.
							DataToSendStr &= "|!!|" & DataToSend.GetType().AssemblyQualifiedName & "|$$|" & serData
						End If
					Else
						' A Nothing value still sends an empty slot so later parameters keep their
						' positions.
						DataToSendStr &= "|!!|"
					End If
				Next
			End If

			'First we need to create the information about the outgoing RPC
			Dim NewTransactionID As Long = Long.MinValue

			SyncLock TransactionIDLocker
				' Next() returns 0 to Int32.MaxValue - 1, so IDs are never negative.
				NewTransactionID = TransactionIDGenerator.Next()
			End SyncLock

			Dim NewRPC As New RPCInfo(ParentName, NewTransactionID)

			'Next, add this to the pending list
			SyncLock PendingRemoteFunctionCalls
				' Registered before sending so a fast reply already finds it in the list.
				PendingRemoteFunctionCalls.Add(NewRPC)
			End SyncLock

			'Increment counters because we are calling
			Interlocked.Increment(_TransactionCounter)
			RaiseEvent TransactionCountChanged(Me)

			'Generate the actual string
			Dim NewDataString As String = ">->" & ParentName & "|!!|" & NewTransactionID.ToString & DataToSendStr & "<-<"

			'Now we send this
			ClientConnection.Send(NewDataString)

			'Then we wait for the resetevent to be set until the specified timeout
			If Not NewRPC.ResetEvent.WaitOne(TimeoutToUse, False) Then
				'We didn't get the reset event before the timeout expired; throw timeout error
				SyncLock PendingRemoteFunctionCalls
					PendingRemoteFunctionCalls.Remove(NewRPC)
				End SyncLock

				NewRPC.Dispose()
				NewRPC = Nothing

				Throw New Exception("The remote server failed to reply to a call of function" & ParentName & " with transaction ID '" & NewTransactionID.ToString & "'")
			Else
				'We woke up and this is still in the list
				SyncLock PendingRemoteFunctionCalls
					PendingRemoteFunctionCalls.Remove(NewRPC)
				End SyncLock

				' A cancelled call arrives here with RPCException set by CancelPendingCalls.
				If NewRPC.RPCException Is Nothing Then
					' An empty reply field becomes Nothing in NewDataReceived and ends up here.
					If NewRPC.StateObject Is Nothing Then
						NewRPC.Dispose()
						NewRPC = Nothing

						Throw New Exception("The remote server responded to the RPC, but no data was returned. The calling function was " & ParentName & " with transaction ID '" & NewTransactionID.ToString & "'")
					Else

						'Everything ok
						Dim ReplyState As String = CStr(NewRPC.StateObject)
						NewRPC.Dispose()
						NewRPC.FunctionName = Nothing
						NewRPC.ResetEvent = Nothing

						' DeserializeParameter throws CALVIZODataException if the sent type cannot be
						' assigned to T.
						Return DirectCast(DeserializeParameter(ReplyState, GetType(T)), T)
					End If
				Else
					Dim RPCError As Exception = NewRPC.RPCException
					NewRPC.Dispose()
					Throw RPCError
				End If
			End If

		Catch ex As Exception
			CancelPendingCalls()

			Throw ex
		End Try

	End Function

	''' <summary>
	''' Sets an exception on each waiting call and wakes it; each call then removes itself from the
	''' list.
	''' </summary>
	Protected Sub CancelPendingCalls()
		'Cancel all pending function calls
		SyncLock PendingRemoteFunctionCalls
			For Each itm As RPCInfo In PendingRemoteFunctionCalls

				itm.RPCException = New Exception("A remote procedure call was cancelled because of an unknown communications error.")
				itm.ResetEvent.Set()
			Next
		End SyncLock
	End Sub

	Public Function SubscribeToOptionalEvent(ByVal EventName As String) As CALVIZOResponseObject(Of Object) 'Return boolean because cannot return success message with nothing

		Return CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("SubscribeToOptionalEvent", New Object() {EventName})
	End Function

	Public Function UnSubscribeFromOptionalEvent(ByVal EventName As String) As CALVIZOResponseObject(Of Object)

		Return CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("UnSubscribeFromOptionalEvent", New Object() {EventName})
	End Function

	'Async sub
	Public Sub AsyncUnSubscribeFromOptionalEvent(ByVal EventName As String)

		Dim Worker As New ComponentModel.BackgroundWorker

        AddHandler Worker.DoWork, AddressOf AsyncUnsubWorker

		Worker.RunWorkerAsync(EventName)
	End Sub
	Private Sub AsyncUnsubWorker(ByVal sender As Object, ByVal e As ComponentModel.DoWorkEventArgs)
		'Call function
		CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("UnSubscribeFromOptionalEvent", New Object() {CStr(e.Argument)})
	End Sub

	'Async sub
	Public Sub AsyncSubscribeToOptionalEvent(ByVal EventName As String)

		Dim Worker As New ComponentModel.BackgroundWorker

        AddHandler Worker.DoWork, AddressOf AsyncSubWorker

		Worker.RunWorkerAsync(EventName)
	End Sub
    Private Sub AsyncSubWorker(ByVal sender As Object, ByVal e As ComponentModel.DoWorkEventArgs)
		'Call function
		CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("SubscribeToOptionalEvent", New Object() {CStr(e.Argument)})
	End Sub

#End Region

#Region "Event Methods"
	''' <summary>
	''' Any malformed message is dropped without notice by the empty Catch.
	''' </summary>
	Private Sub NewDataReceived(Sender As IClientConnection, NewDataBytes() As Byte) Handles _ClientConnection.NewDataReceived
		Try
			Dim NewDataString As String = System.Text.Encoding.ASCII.GetString(NewDataBytes, 0, NewDataBytes.Length)
			' Strips the three-character markers from both ends: ">->abc<-<" has length 9, so
			' Mid(s, 4, 3) gives "abc".
			Dim NewDataCleaned As String = Mid(NewDataString, 4, NewDataString.Length - 6) '< --- 4 = ">->".length + 1; 6 = "<-<".length + ">->".length

			'Process data
			If InStr(NewDataCleaned, "|**|") > 0 Then
				' Fields: 0 message type, 1 function name, 2 transaction ID, 3 onward the
				' parameters or reply. Messages without "|**|" are ignored.
				Dim SeparatedMessageParts() As String = Split(NewDataCleaned, "|**|")

				Dim MessageHeader As MessageType = SeparatedMessageParts(0)

				Dim FunctionNameStr As String = SeparatedMessageParts(1)
				Dim TransactionIDStr As String = SeparatedMessageParts(2)

				'Deserialize paramaters
				Dim ParamatersToUse() As Object = Nothing

				' Five fields give ParamatersToUse indexes 0 and 1, filled from fields 3 and 4.
				If MessageHeader = MessageType.Event_ServerToClient AndAlso SeparatedMessageParts.Length > 3 Then
					Dim ExpectedTypes() As Type = GetEventParameterTypes(FunctionNameStr)

					'Create parameters
					ReDim ParamatersToUse(SeparatedMessageParts.Length - 4)

					'Get parsed data
					For i As Integer = 3 To SeparatedMessageParts.Length - 1
						' An empty field stands for a Nothing argument.
						If SeparatedMessageParts(i) <> "" Then
							Dim ExpectedType As Type = Nothing
							If ExpectedTypes IsNot Nothing AndAlso i - 3 < ExpectedTypes.Length Then
								ExpectedType = ExpectedTypes(i - 3)
							End If

							ParamatersToUse(i - 3) = DeserializeParameter(SeparatedMessageParts(i), ExpectedType)
						Else
							ParamatersToUse(i - 3) = Nothing
						End If
					Next
				End If

				'Increment counters because we received something on this connection
				Interlocked.Increment(_TransactionCounter)
				RaiseEvent TransactionCountChanged(Me)

				If MessageHeader = MessageType.FunctionReply_ServerToClient Then
					'The reply is deserialized by the caller, which knows the expected type
					Dim ReplyData As String = SeparatedMessageParts(3)
					If ReplyData = "" Then ReplyData = Nothing

					'Try and assign this reply
					SyncLock PendingRemoteFunctionCalls
						For Each CalledFunction As RPCInfo In PendingRemoteFunctionCalls
							' CLng throws on a non-numeric ID, and the whole message is then
							' dropped by the Catch.
							If CalledFunction.FunctionName = FunctionNameStr And CalledFunction.TransactionID = CLng(TransactionIDStr) Then
								'This function is matched, assign the reply state object
								CalledFunction.StateObject = ReplyData

								'Signal reset event
								CalledFunction.ResetEvent.Set()

								Exit For
							End If
						Next

					End SyncLock
				ElseIf MessageHeader = MessageType.Event_ServerToClient Then
					'Process event message

					'Call sub in another thread
					OnEventReceived(FunctionNameStr, ParamatersToUse)

				End If

			End If

		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' VB keeps each event's delegates in a hidden private field named EventName &amp; "Event"; its
	''' Invoke signature gives the argument types.
	''' </summary>
	Private Function GetEventParameterTypes(ByVal EventName As String) As Type()
		' Private fields of base classes are not returned, so the event must be declared on the
		' runtime type itself.
		Dim EventField As FieldInfo = Me.GetType.GetField(EventName & "Event", BindingFlags.Instance Or BindingFlags.NonPublic)
		If EventField Is Nothing Then Return Nothing

		Dim InvokeMethod As MethodInfo = EventField.FieldType.GetMethod("Invoke")
		If InvokeMethod Is Nothing Then Return Nothing

		Return Array.ConvertAll(InvokeMethod.GetParameters(), Function(p As ParameterInfo) p.ParameterType)
	End Function

	''' <summary>
	''' An unknown type, a missing expected type, or a type not assignable to the expected one
	''' throws CALVIZODataException; an argument beyond the handler's declared count therefore drops
	''' the whole event.
	''' </summary>
	Private Shared Function DeserializeParameter(ByVal RawParameter As String, ByVal ExpectedType As Type) As Object
		If String.IsNullOrEmpty(RawParameter) Then Return Nothing

		Dim ParamSplit() As String = Split(RawParameter, "|$$|")
		' With throwOnError False, an unresolvable name gives Nothing instead of an exception.
		Dim ParamType As Type = Type.GetType(ParamSplit(0), False)

		If ParamType Is Nothing OrElse ExpectedType Is Nothing OrElse Not ExpectedType.IsAssignableFrom(ParamType) Then
			Throw New CALVIZODataException("Received data of an unexpected type.")
		End If

		Dim ser As New System.Xml.Serialization.XmlSerializer(ParamType)

		Using sr As New IO.StringReader(ParamSplit(1))
			Return ser.Deserialize(sr)
		End Using
	End Function

	''' <summary>
	''' Each event runs its handlers on a new thread, so handlers of separate events may run in
	''' parallel and out of order.
	''' </summary>
	Protected Overridable Sub OnEventReceived(ByVal callingFunction As String, ByVal parameters As Object())
		'Parameters come in the form of a single array (where first ordinal = parameter 1, etc)

		'Use refelection to call the event of the specified "FunctionName"+"Event"
		Dim EventField As FieldInfo = Me.GetType.GetField(callingFunction & "Event", BindingFlags.Instance Or BindingFlags.NonPublic)

		If EventField IsNot Nothing Then
			'Method exists, build event
			Dim fea As New FireEventArgs
			' The delegate list is captured now; handlers added later are not called for this
			' event.
			fea.Delegates = EventField.GetValue(Me)
			fea.Arguments = parameters

			Dim th As New Thread(AddressOf FireEventCallback)

			th.Name = "CALVIZO Event Thread"
				
			th.Start(fea)
		End If
	End Sub

	Private Sub FireEventCallback(state As Object)
		'This function is called to FireEvents
		Dim fea As FireEventArgs = DirectCast(state, FireEventArgs)

		Dim EventDelegate As MulticastDelegate = fea.Delegates
		Dim EventArguments As Object() = fea.Arguments

		If EventDelegate IsNot Nothing Then
			'For each handler in the event, execute
			For Each itm As [Delegate] In EventDelegate.GetInvocationList
				' Arguments must match each handler's parameters in count and type, or Invoke
				' throws on this thread.
				Try
					itm.Method.Invoke(itm.Target, EventArguments)
				Catch ex As Exception

				End Try
			Next
		End If

	End Sub

	''' <summary>
	''' Status is reported before pending calls are cancelled.
	''' </summary>
	Private Sub ConnStatusChange(Sender As IClientConnection, NewStatus As ConnectionStatus) Handles _ClientConnection.StatusChangeReported
		RaiseEvent StatusChanged(Me)

		If NewStatus = ConnectionStatus.OnError Then
			'Cancel all pending function calls
			CancelPendingCalls()
		End If

		If CALVIZOKeepAliveActive Then
			If NewStatus = ConnectionStatus.Connected Then
				'Enable keepalive

				If Not CALVIZOKeepAliveTimer.Enabled Then
					' Pings every 5 seconds while connected; any other status stops the timer.
					CALVIZOKeepAliveTimer.Interval = 5000
					CALVIZOKeepAliveTimer.Start()
				End If
			Else
				'Disable CALVIZOKeepAliveTimer
				CALVIZOKeepAliveTimer.Stop()
			End If
		End If
	End Sub

	''' <summary>
	''' A failed ping still cancels every pending call through CallRemoteFuntion.
	''' </summary>
	Private Sub KeepAliveTimerElapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles CALVIZOKeepAliveTimer.Elapsed
		'Called when the CALVIZOKeepAliveTimer timer elapses
		Try
			Ping()
		Catch ex As Exception

		End Try
	End Sub

	Public Function Ping() As CALVIZOResponseObject(Of Object)
		Dim NewTimeout As New CALVIZOCustomTimeout
		' Longer than the 5-second timer interval, so a new ping can start while the last one
		' still waits.
		NewTimeout.CustomTimeout = 10000 '10sec timeout on ping
		Return CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("Ping", New Object() {NewTimeout})
	End Function

#End Region

#Region "Array Extension Methods"
	Protected Sub AsyncRemoteMethodName(Of T)(ByVal callback As Action(Of T), ByVal Params As Object())
		'Called to execute generic async version of given remote function

		'Get calling function name
		Dim ParentName As String = (New System.Diagnostics.StackTrace).GetFrame(1).GetMethod.Name
		' Frame 1 is the calling method, so the caller must be named after the remote function,
		' with or without a leading "Async".
		If ParentName.StartsWith("Async", StringComparison.Ordinal) Then ParentName = ParentName.Substring(5)

		'Call async version of call
		AsyncRemoteFunction(ParentName, callback, Params)
	End Sub

	Protected Sub AsyncRemoteFunction(Of T)(ByVal ParentName As String, ByVal callback As Action(Of T), ByVal Params() As Object)
		'Async version of call, use particular class object ONLY
		Dim bw As New ComponentModel.BackgroundWorker
		Dim WorkHelper As New WorkManager(Of T)(Me, ParentName, callback, Params)

		AddHandler bw.DoWork, AddressOf WorkHelper.DoWork
		AddHandler bw.RunWorkerCompleted, AddressOf WorkHelper.RunWorkerCompleted

		bw.RunWorkerAsync()
	End Sub

	Private Class WorkManager(Of T)
		Private _parent As CALVIZOClientBase
		Private _methodName As String
		Private _callback As Action(Of T)
		Private _params() As Object
		Private _response As T

		Public Sub New(ByVal parent As CALVIZOClientBase, ByVal methodName As String, ByVal callback As Action(Of T), ByVal Params As Object())
			_parent = parent
			_methodName = methodName
			_callback = callback
			_params = Params
		End Sub

		Public Sub DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_response = _parent.CallRemoteFuntion(Of T)(_methodName, _params)
		End Sub

		Public Sub RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
			' Runs on completion; if the call threw, _response keeps its default value and the
			' callback still receives it.
			_callback.Invoke(_response)
		End Sub
	End Class

	Protected Function CallRemoteMethodName(Of T)(ParamArray Params() As Object) As T
		'Called to execute remote function by using current method name via reflection
		Dim ParentName As String = (New System.Diagnostics.StackTrace).GetFrame(1).GetMethod.Name
		Return CallRemoteFuntion(Of T)(ParentName, Params)
	End Function
#End Region

End Class
End Namespace
