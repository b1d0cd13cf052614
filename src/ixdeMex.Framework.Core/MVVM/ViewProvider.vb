' Creates a view for a view model by asking a matcher for a view type for the object's exact
' runtime type only, then instantiating that type; base types are not tried.
Imports System

Namespace MVVM
Public Class ViewProvider
   Implements IViewProvider

            Private ReadOnly _ViewLocator As IViewModelViewMatcher

            Public Sub New(viewLocator As IViewModelViewMatcher)
                If viewLocator Is Nothing Then
                    Throw New ArgumentNullException(NameOf(viewLocator))
                End If

                Me._ViewLocator = viewLocator
            End Sub

            Public Function GetView(viewModel As Object, Optional context As String = Nothing) As Object Implements IViewProvider.GetView
                Dim viewModelType = viewModel.GetType()
                Dim vt = Me._ViewLocator.GetViewType(viewModelType, context)
                If vt IsNot Nothing Then
                    Return Me.CreateView(vt)
                Else
                    Return Nothing
                End If
            End Function

            ''' <summary>
            ''' Subclasses may override this to build views differently. The default needs a public
            ''' parameterless constructor and returns Nothing on any failure, just as when no type
            ''' matches.
            ''' </summary>
            Protected Overridable Function CreateView(viewType As Type) As Object
                Try
                    Return Activator.CreateInstance(viewType)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Function

        End Class
    End Namespace
