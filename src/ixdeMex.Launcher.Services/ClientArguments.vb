' Converts between a launcher's command-line argument array and a ClientArguments object, in both
' directions. Parse checks each argument against the key prefixes and fills the matching property.
' ToString writes the fields back as one space-separated string using the same key constants.
' Window coordinates are written and read with the invariant culture, so the decimal separator
' matches on every locale.
Imports System.Globalization
Imports ixdeMex.Launcher.Services.Internal

Namespace ixdeMex.Launcher.Services
Public NotInheritable Class ClientArguments

#Region "Keys"
    Public Const KeySessionV1 As String = "sessionID:"
    Public Const KeySessionV2 As String = "session:"
    ''' <summary>
    ''' ToString emits this key, but Parse has no case for it and ignores it; SessionVersion is
    ''' instead set by which session key matched.
    ''' </summary>
    Public Const KeySessionVersion As String = "sessionversion:"
    Public Const KeyDisableAnimation As String = "-a"
    Public Const KeyWindow As String = "window:"
    Public Const KeyUsername As String = "username:"
    Public Const KeyPasswordHash As String = "password:"
    Public Const KeyHost As String = "host:"
    Public Const KeyProxyMode As String = "proxymode:"
    Public Const KeyProxyHost As String = "proxyhost:"
    Public Const KeyProxyUsername As String = "proxyusername:"
    Public Const KeyProxyPassword As String = "proxypassword:"
    Public Const KeyProxyProjectGUID As String = "proxyprojectguid:"
    Public Const KeyProjectID As String = "projectid:"
#End Region

    Public Property SessionVersion As Integer
    Public Property SessionID As Integer
    Public Property Username As String
    Public Property PasswordHash As String
    Public Property Host As String
    Public Property ProxyMode As ProxyMode
    Public Property ProxyHost As String
    Public Property ProxyUsername As String
    Public Property ProxyPassword As String
    Public Property ProxyProjectGUID As String
    Public Property ProjectID As Long
    Public Property WindowState As WindowState
    Public Property WindowLeft As Double
    Public Property WindowTop As Double
    Public Property WindowWidth As Double
    Public Property WindowHeight As Double
    Public Property DisableAnimation As Boolean

    ''' <summary>
    ''' Arguments with no known prefix are skipped, and a key given twice keeps its last value.
    ''' Select Case True runs only the first case whose StartsWith test holds. Any argument
    ''' beginning with -a, such as -abc, sets DisableAnimation.
    ''' </summary>
    Public Shared Function Parse(args() As String) As ClientArguments
        Dim result As ClientArguments = New ClientArguments
        For Each arg In args
            Select Case True
                ' sessionID:5 fails the session: test at its eighth character, so at most one
                ' session key matches an argument.
                Case arg.StartsWith(KeySessionV1)
                    result.SessionVersion = 1
                    result.SessionID = arg.RemoveKey(KeySessionV1).ConvertTo(Of Integer)()
                Case arg.StartsWith(KeySessionV2)
                    result.SessionVersion = 2
                    result.SessionID = arg.RemoveKey(KeySessionV2).ConvertTo(Of Integer)()
                Case arg.StartsWith(KeyDisableAnimation)
                    result.DisableAnimation = True
                Case arg.StartsWith(KeyWindow)
                    ' The value needs at least five comma-separated parts, or indexing throws
                    ' IndexOutOfRangeException, and extra parts are ignored. For example,
                    ' window:<state>,10.5,20,800,600 gives Left 10.5, Top 20, Width 800 and Height
                    ' 600.
                    Dim parts = arg.RemoveKey(KeyWindow).Split(","c)
                    result.WindowState = parts(0).ConvertTo(Of WindowState)()
                    result.WindowLeft = Double.Parse(parts(1), CultureInfo.InvariantCulture)
                    result.WindowTop = Double.Parse(parts(2), CultureInfo.InvariantCulture)
                    result.WindowWidth = Double.Parse(parts(3), CultureInfo.InvariantCulture)
                    result.WindowHeight = Double.Parse(parts(4), CultureInfo.InvariantCulture)
                Case arg.StartsWith(KeyUsername)
                    result.Username = arg.RemoveKey(KeyUsername)
                Case arg.StartsWith(KeyPasswordHash)
                    result.PasswordHash = arg.RemoveKey(KeyPasswordHash)
                Case arg.StartsWith(KeyHost)
                    result.Host = arg.RemoveKey(KeyHost)
                Case arg.StartsWith(KeyProxyMode)
                    result.ProxyMode = arg.RemoveKey(KeyProxyMode).ConvertTo(Of ProxyMode)
                Case arg.StartsWith(KeyProxyHost)
                    result.ProxyHost = arg.RemoveKey(KeyProxyHost)
                Case arg.StartsWith(KeyProxyUsername)
                    result.ProxyUsername = arg.RemoveKey(KeyProxyUsername)
                Case arg.StartsWith(KeyProxyPassword)
                    result.ProxyPassword = arg.RemoveKey(KeyProxyPassword)
                Case arg.StartsWith(KeyProxyProjectGUID)
                    result.ProxyProjectGUID = arg.RemoveKey(KeyProxyProjectGUID)
                Case arg.StartsWith(KeyProjectID)
                    result.ProjectID = arg.RemoveKey(KeyProjectID).ConvertTo(Of Long)()
            End Select
        Next
        Return result
    End Function

    Public Overrides Function ToString() As String
        ' The session token is written only for version 1 or 2, using the key that Parse maps back
        ' to that version.
        Dim session As String = String.Empty
        If (Me.SessionVersion = 1) Then
            session = $"{KeySessionV1}{Me.SessionID} "
        ElseIf (Me.SessionVersion = 2) Then
            session = $"{KeySessionV2}{Me.SessionID} "
        End If
        Dim animation As String = If(Me.DisableAnimation, $" {KeyDisableAnimation}", String.Empty)

        ' Every other field is always written, even when unset: a Nothing string gives an empty
        ' value such as username:, and -a is appended only when the flag is true.
        Return $"{session}{KeySessionVersion}{Me.SessionVersion} {KeyUsername}{Me.Username} {KeyPasswordHash}{Me.PasswordHash} {KeyHost}{Me.Host} {KeyProxyMode}{Me.ProxyMode} {KeyProxyHost}{Me.ProxyHost} " +
            $"{KeyProxyUsername}{Me.ProxyUsername} {KeyProxyPassword}{Me.ProxyPassword} {KeyProxyProjectGUID}{Me.ProxyProjectGUID} {KeyProjectID}{Me.ProjectID} " +
            $"{KeyWindow}{Me.WindowState},{Me.WindowLeft.ToString(CultureInfo.InvariantCulture)},{Me.WindowTop.ToString(CultureInfo.InvariantCulture)},{Me.WindowWidth.ToString(CultureInfo.InvariantCulture)},{Me.WindowHeight.ToString(CultureInfo.InvariantCulture)}{animation}"
    End Function
End Class
End Namespace
