Namespace MVVM

    ''' <summary>
    ''' An input field of a form: label, description and the type of value it takes.
    ''' </summary>
    Public MustInherit Class InputField
        Inherits NotificationObject

        Protected Sub New(label As String, description As String, fieldType As Type)
            Me.Label = label
            Me.Description = description
            Me.FieldType = fieldType
        End Sub

        Public ReadOnly Property Label As String
        Public ReadOnly Property Description As String
        Public ReadOnly Property FieldType As Type

    End Class

    ''' <summary>
    ''' An input field holding a value of type T.
    ''' </summary>
    Public Class InputField(Of T)
        Inherits InputField

        Public Sub New(label As String, value As T, description As String)
            MyBase.New(label, description, GetType(T))
            _Value = value
        End Sub

        Private _Value As T
        Public Property Value As T
            Get
                Return _Value
            End Get
            Set(value As T)
                Me.SetValue(_Value, value)
            End Set
        End Property

    End Class

End Namespace
