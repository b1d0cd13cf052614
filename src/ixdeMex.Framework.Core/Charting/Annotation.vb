' Base type for chart annotations, holding the title, fill color and visibility that every
' annotation exposes through IAnnotation. Each setter stores its value through the inherited
' SetValue. Color may also be assigned by AnnotationsCollection when an annotation is inserted
' while automatic colors are on.
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting

    Public MustInherit Class Annotation
        Inherits NotificationObject
        Implements IAnnotation

        Private _Title As String
        ''' <summary>
        ''' A Title
        ''' </summary>
        Public Property Title As String Implements IAnnotation.Title
            Get
                Return Me._Title
            End Get
            Set(value As String)
                Me.SetValue(Me._Title, value)
            End Set
        End Property

        Private _Color As String
        ''' <summary>
        ''' The fillingcolor of the annotation
        ''' </summary>
        Public Property Color As String Implements IAnnotation.Color
            Get
                Return Me._Color
            End Get
            Set(value As String)
                Me.SetValue(Me._Color, value)
            End Set
        End Property

        ''' <summary>
        ''' New annotations are visible until IsVisible is set to False.
        ''' </summary>
        Private _IsVisible As Boolean = True
        ''' <summary>
        ''' Determines if something is visible
        ''' </summary>
        Public Property IsVisible As Boolean Implements IAnnotation.IsVisible
            Get
                Return Me._IsVisible
            End Get
            Set(value As Boolean)
                Me.SetValue(Me._IsVisible, value)
            End Set
        End Property

    End Class


End Namespace
