' Creates a view for a view model by asking a matcher for a view type. It tries the object's
' runtime type first and then each ancestor, stopping before Object, and instantiates the first
' view type found.
Imports System

Namespace MVVM
Public Class BaseTypeViewProvider
   Implements IViewProvider

            Private ReadOnly _ViewLocator As IViewModelViewMatcher

            Public Sub New(viewLocator As IViewModelViewMatcher)
                If viewLocator Is Nothing Then
                    Throw New ArgumentNullException(NameOf(viewLocator))
                End If

                Me._ViewLocator = viewLocator
            End Sub

            Public Function GetView(viewModel As Object, Optional context As String = Nothing) As Object Implements IViewProvider.GetView
                ' A Nothing view model throws here before any lookup is made.
                Dim t = viewModel.GetType()
                Do While t IsNot Nothing AndAlso t IsNot GetType(Object)
                    Dim vt = Me._ViewLocator.GetViewType(t, context)
                    If vt IsNot Nothing Then
                        Return Me.CreateView(vt)
                    End If

                    t = t.BaseType
                Loop
                Return Nothing
            End Function

            Private Function CreateView(viewType As Type) As Object
                ' Needs a public parameterless constructor. Any failure gives Nothing instead of
                ' an exception, and the walk up the base types does not resume.
                Try
                    Return Activator.CreateInstance(viewType)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Function

        End Class
    End Namespace
