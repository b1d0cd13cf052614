' Keeps a list of (connection, registration, event name) entries and sends event payloads out to
' the connections registered for a given registration and event type. Every read and write of the
' list takes one private lock. Add, Remove and RemoveAll also prune entries whose connection fails
' the optional active test given to the constructor. SendEventPayloadInternal copies the matching
' entries under the lock, keeping one per distinct connection. It then builds the payload once and
' calls the send delegate for each connection with the lock released, so a slow send does not
' block registration changes.
Imports System.Threading

Public Class EventRegistrationCollection(Of TConnection)


    ' ******************************************************************************************************************************************************
    ' ** CONTRUCTOR
    ' ******************************************************************************************************************************************************
#Region "CONSTRUCTOR"
    ''' <summary>
    ''' When no test is supplied, nothing is ever pruned automatically; entries stay until Remove,
    ''' RemoveAll or Clear drops them.
    ''' </summary>
    Public Sub New(
        Optional activeConnectionTest As Func(Of TConnection, Boolean) = Nothing
    )
        _ActiveConnectionTest = activeConnectionTest
    End Sub
#End Region


    ' ******************************************************************************************************************************************************
    ' ** PROPERTIES
    ' ******************************************************************************************************************************************************
#Region "PROPERTIES"
    Public ReadOnly Property Count As Integer
        Get
            SyncLock _Locker
                Return _Registrations.Count
            End SyncLock
        End Get
    End Property

    Private ReadOnly _ActiveConnectionTest As Func(Of TConnection, Boolean)
#End Region


    ' ******************************************************************************************************************************************************
    ' ** PUBLIC METHODS
    ' ******************************************************************************************************************************************************
#Region "PUBLIC METHODS"
    Public Sub Add(
        connection As TConnection,
        registration As IEventRegistration,
        eventName As String
    )

        ' Building the map validates the arguments before the lock is taken: a null connection or
        ' registration, or an empty event name, throws ArgumentNullException.
        Dim map As New EventRegistrationMap(connection, registration, eventName)

        SyncLock _Locker
            ' The list does not reject duplicates, so adding the same triple twice stores two
            ' entries.
            _Registrations.Add(map)

            ' Pruning on every Add keeps dead connections from building up even if nobody ever
            ' calls Remove for them.
            CleanUpOldConnections()
        End SyncLock
    End Sub
    Public Function GetRegistrations() As List(Of (connection As TConnection, registration As IEventRegistration))
        SyncLock _Locker
            ' Returns a fresh list, so callers can enumerate it without holding the lock; event
            ' names are not included, and duplicate entries show up as repeated pairs.
            Return (From x In _Registrations Select (x.Connection, x.Registration)).ToList()
        End SyncLock
    End Function

    Public Function Remove(
        connection As TConnection,
        registration As IEventRegistration,
        eventName As String
    ) As Boolean

        Dim map As New EventRegistrationMap(connection, registration, eventName)

        SyncLock _Locker
            ' Takes only the first equal entry, so a triple added twice needs two Remove calls,
            ' and both return True.
            Dim match = (From x In _Registrations Where x.Equals(map)).FirstOrDefault

            If match IsNot Nothing Then
                _Registrations.Remove(match)
            End If

            CleanUpOldConnections()

            ' Reports whether an explicit match was found; entries dropped only by pruning do not
            ' count.
            Return match IsNot Nothing
        End SyncLock

    End Function

    Public Function RemoveAll(connection As TConnection) As Integer
        SyncLock _Locker
            ' Uses the stored connection's Equals, which is safe because the map constructor
            ' forbids a null connection; the returned count excludes entries pruned on the next
            ' line.
            Dim result = _Registrations.RemoveAll(Function(x) x.Connection.Equals(connection))
            CleanUpOldConnections()
            Return result
        End SyncLock
    End Function

    Public Sub Clear()
        SyncLock _Locker
            _Registrations.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' The generic constraints tie the event type to its registration type at compile time; the
    ''' work is done by the non-generic method.
    ''' </summary>
    Public Sub SendEventPayload(Of TEvent As IRegisterableEvent(Of TRegistration), TRegistration As IEventRegistration)(
        sourceEvent As TEvent,
        registration As TRegistration,
        payloadFactory As Func(Of Byte()),
        sendMethod As Action(Of TConnection, Byte())
    )

        SendEventPayloadInternal(sourceEvent, registration, payloadFactory, sendMethod)
    End Sub
    Public Sub SendEventPayloadInternal(
        sourceEvent As IServerEvent,
        registration As IEventRegistration,
        payloadFactory As Func(Of Byte()),
        sendMethod As Action(Of TConnection, Byte())
    )

        Dim toSend As List(Of EventRegistrationMap) = Nothing

        ' Matching uses the runtime type's full name, so entries added with a base type's name do
        ' not match an instance of a derived event type.
        Dim eventName = sourceEvent.GetType.FullName

        'Need to thread safe new registrations being added while this enumerates. Don't want the uber lock active when sending things though
        SyncLock _Locker
            ' Grouping by connection collapses duplicate entries, so a connection registered twice
            ' for the same registration and event still gets a single send.
            toSend = (From x In _Registrations
                      Where x.Registration.Equals(registration) _
                      AndAlso x.EventName.Equals(eventName)
                      Group By x.Connection Into Group) _
                      .Select(Function(x) x.Group.FirstOrDefault).ToList()
        End SyncLock

        'if there are no registrations then don't even bother generating the payload
        If toSend.Count = 0 Then Return

        ' Called once only when there is at least one recipient, and the same array instance is
        ' passed to every send.
        Dim payload = payloadFactory.Invoke()

        For Each r In toSend
            ' An exception from sendMethod ends the loop, so connections later in the list are not
            ' sent to.
            sendMethod.Invoke(r.Connection, payload)
        Next
    End Sub
#End Region


    ' ******************************************************************************************************************************************************
    ' ** PRIVATE METHODS
    ' ******************************************************************************************************************************************************
#Region "PRIVATE METHODS"
    ''' <summary>
    ''' Must run with _Locker held; every caller invokes it inside its SyncLock block.
    ''' </summary>
    Private Sub CleanUpOldConnections()
        If _ActiveConnectionTest IsNot Nothing Then
            _Registrations.RemoveAll(Function(x) Not _ActiveConnectionTest.Invoke(x.Connection))
        End If
    End Sub
#End Region


    ' ******************************************************************************************************************************************************
    ' ** DATA MEMBERS
    ' ******************************************************************************************************************************************************
#Region "DATA MEMBERS"
    Private ReadOnly _Registrations As New List(Of EventRegistrationMap)
    Private ReadOnly _Locker As New Object()
#End Region


    ' ******************************************************************************************************************************************************
    ' ** NESTED TYPES
    ' ******************************************************************************************************************************************************
#Region "NESTED TYPES"
    ''' <summary>
    ''' An immutable triple whose constructor enforces non-null connection and registration and a
    ''' non-empty event name.
    ''' </summary>
    Private Class EventRegistrationMap
        Public Sub New(
            connection As TConnection,
            registration As IEventRegistration,
            eventName As String
        )
            If connection Is Nothing Then Throw New ArgumentNullException("connection")
            If registration Is Nothing Then Throw New ArgumentNullException("registration")
            If String.IsNullOrEmpty(eventName) Then Throw New ArgumentNullException("eventName", "cannot be null or empty")

            _Connection = connection
            _Registration = registration
            _EventName = eventName
        End Sub

        Public ReadOnly Property Connection As TConnection
            Get
                Return _Connection
            End Get
        End Property
        Public ReadOnly Property Registration As IEventRegistration
            Get
                Return _Registration
            End Get
        End Property
        Public ReadOnly Property EventName As String
            Get
                Return _EventName
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj IsNot EventRegistrationMap Then
                Return False
            Else
                Dim other = CType(obj, EventRegistrationMap)
                ' Equality needs all three parts to agree; the connection is compared through
                ' Object.Equals and the registration through its own Equals.
                Return Object.Equals(Connection, other.Connection) AndAlso Registration.Equals(other.Registration) AndAlso EventName = other.EventName
            End If
        End Function

        Private _Connection As TConnection
        Private _Registration As IEventRegistration
        Private _EventName As String
    End Class
#End Region
End Class
