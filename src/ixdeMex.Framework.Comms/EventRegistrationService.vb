''' <summary>
''' Records which server connections asked for which event under which registration, for
''' IEventRegistrationService callers. All access to the shared list happens under one private lock.
''' Add and Remove both sweep out entries whose connection reports IsActive False, so dead
''' connections are dropped even when no disconnect was reported. GetConnections returns a list of
''' distinct active connections built while the lock is held. Because it is a separate list, later
''' changes to the registrations do not affect a list already returned.
''' </summary>
Public Class EventRegistrationService
    Implements IEventRegistrationService


    ' ******************************************************************************************************************************************************
    ' ** PUBLIC MEHODS
    ' ******************************************************************************************************************************************************
    Private ReadOnly _locker As New Object
    ''' <summary>
    ''' May hold duplicate triples, because Add does not check for an existing equal entry.
    ''' </summary>
    Private ReadOnly _registrations As New List(Of EventRegistrationMap)

    #Region "IEVENTREGISTRATIONSERVICE"
    Public Sub Add(connection As IServerConnection, registration As IEventRegistration, eventName As String) _
    Implements IEventRegistrationService.Add

        Dim map As New EventRegistrationMap(connection, registration, eventName)
        SyncLock _locker
            _registrations.Add(map)

            'Ensure that we clean up any in active mappings in case the server hasn't been
            'notified of any lost connections
            For i = _registrations.Count - 1 To 0 Step -1
                ' The loop walks backwards so RemoveAt does not shift entries that have not been
                ' visited yet.
                If _registrations(i).Connection.IsActive = False Then
                    _registrations.RemoveAt(i)
                End If
            Next
        End SyncLock
    End Sub

    Public Function Remove(connection As IServerConnection, registration As IEventRegistration, eventName As String) As Boolean _
    Implements IEventRegistrationService.Remove

        Dim result = False
        ' Building the map validates arguments before locking: a null connection or registration,
        ' or an empty event name, throws ArgumentNullException.
        Dim toBeRemoved As New EventRegistrationMap(connection, registration, eventName)
        SyncLock _locker
            For i = _registrations.Count - 1 To 0 Step -1
                Dim r = _registrations(i)
                ' Unlike a first-match removal, every equal active entry is removed, so duplicates
                ' go together. If the connection has already gone inactive, its matching entry is
                ' still removed by the next branch but the result stays False.
                If r.Connection.IsActive = True AndAlso r.Equals(toBeRemoved) Then
                    _registrations.RemoveAt(i)
                    result = True
                ElseIf r.Connection.IsActive = False Then
                    _registrations.RemoveAt(i)
                End If
            Next
        End SyncLock

        Return result
    End Function

    Public Function GetConnections(registration As IEventRegistration, eventName As String) As IEnumerable(Of IServerConnection) _
    Implements IEventRegistrationService.GetConnections
        Dim result As IEnumerable(Of IServerConnection)

        SyncLock _locker

            ' Grouping by connection uses the connection's Equals and GetHashCode, so a connection
            ' registered twice appears once; ToList runs inside the lock, so the query does not
            ' read the list after the lock is released.
            result = (From x In _registrations _
            Where x.IsRegisteredForEvent(registration, eventName) = True _
            AndAlso x.Connection.IsActive() = True _
            Group By x.Connection Into grp = Group _
            Select (From y In grp _
                    Select conn = y.Connection).FirstOrDefault()).ToList()


        End SyncLock

        Return result

    End Function
    #End Region


    ' ******************************************************************************************************************************************************
    ' ** NESTED TYPES
    ' ******************************************************************************************************************************************************
    Private Class EventRegistrationMap

        Private _Connection As IServerConnection
        Private _Registration As IEventRegistration
        Private _EventName As String

        Public Sub New(connection As IServerConnection, registration As IEventRegistration, eventName As String)
            If connection Is Nothing Then Throw New ArgumentNullException("connection")
            If registration Is Nothing Then Throw New ArgumentNullException("registration")
            If String.IsNullOrEmpty(eventName) Then Throw New ArgumentNullException("eventName", "cannot be null or empty")

            _Connection = connection
            _Registration = registration
            _EventName = eventName
        End Sub

        Public ReadOnly Property Connection As IServerConnection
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

        Public Function IsRegisteredForEvent(registration As IEventRegistration, eventName As String) As Boolean
            ' The event name comparison is String.Equals, which is ordinal and case-sensitive.
            Return Me.Registration.Equals(registration) AndAlso Me.EventName.Equals(eventName)
        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is EventRegistrationMap Then Return False

            Dim other = TryCast(obj, EventRegistrationMap)

            Return Object.Equals(Me.Connection, other.Connection) AndAlso _
            Me.Registration.Equals(other.Registration) AndAlso _
            Me.EventName = other.EventName
        End Function

        Public Overloads Overrides Function GetHashCode() As Integer
            ' Consistent with Equals, since it combines the same three parts. The Long arithmetic
            ' cannot overflow: the first step stays below about 2^40 and the second below 2^49.
            ' NumericExtensions.ToUncheckedInteger then turns the result into the Integer hash.
            Return NumericExtensions.ToUncheckedInteger((Connection.GetHashCode * 397L Xor Registration.GetHashCode) * 397L Xor EventName.GetHashCode)
        End Function

    End Class        'Generic Service allowing registration to events from client connections
End Class
