Namespace MVVM

    ''' <summary>
    ''' A command shown as a button: the command with its title, and whether it is the default
    ''' (Enter) or the close (Escape) command of its page.
    ''' </summary>
    Public Class CommandViewModel
        Inherits NotificationObject

        Public Sub New(command As IObservableCommand, title As String, Optional isDefaultCommand As Boolean = False, Optional isCloseCommand As Boolean = False, Optional icon As Object = Nothing)
            Me.Command = command
            _Title = title
            _IsDefault = isDefaultCommand
            _IsClose = isCloseCommand
            Me.Icon = icon
        End Sub

        ''' <summary>
        ''' The title is the string named key in the resource class resourceType (its shared
        ''' ResourceManager).
        ''' </summary>
        Public Sub New(command As IObservableCommand, resourceType As Type, key As String)
            Me.New(command, GetResourceString(resourceType, key))
        End Sub

        Public ReadOnly Property Command As IObservableCommand
        Public ReadOnly Property Icon As Object

        Private _IsDefault As Boolean
        ''' <summary>
        ''' True for the command that Enter runs.
        ''' </summary>
        Public Property IsDefault As Boolean
            Get
                Return _IsDefault
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsDefault, value)
            End Set
        End Property

        Private _IsClose As Boolean
        ''' <summary>
        ''' True for the command that Escape runs.
        ''' </summary>
        Public Property IsClose As Boolean
            Get
                Return _IsClose
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsClose, value)
            End Set
        End Property

        Private _Title As String
        Public Property Title As String
            Get
                Return _Title
            End Get
            Set(value As String)
                Me.SetValue(_Title, value)
            End Set
        End Property

        Private _IsVisible As Boolean = True
        Public Property IsVisible As Boolean
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsVisible, value)
            End Set
        End Property

        Private Shared Function GetResourceString(resourceType As Type, key As String) As String
            Dim managerProperty = resourceType.GetProperty("ResourceManager", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim manager = DirectCast(managerProperty.GetValue(Nothing), Resources.ResourceManager)
            Return manager.GetString(key)
        End Function

    End Class

End Namespace
