' Chains several matchers: each lookup asks them in enumeration order and returns the first
' non-Nothing view type, or Nothing when all of them decline.
Imports System
Imports System.Collections.Generic

Namespace MVVM
Public Class CompositeViewLocator
   Implements IViewModelViewMatcher

            Private ReadOnly _ViewLocators As IEnumerable(Of IViewModelViewMatcher)

            Public Sub New(viewLocators As IEnumerable(Of IViewModelViewMatcher))
                If viewLocators Is Nothing Then
                    Throw New ArgumentNullException(NameOf(viewLocators))
                End If

                ' The sequence itself is kept, so it is enumerated again on every lookup.
                Me._ViewLocators = viewLocators
            End Sub

            Public Function GetViewType(viewModelType As Type, Optional context As String = Nothing) As Type Implements IViewModelViewMatcher.GetViewType
                For Each locator As IViewModelViewMatcher In Me._ViewLocators
                    Dim vt = locator.GetViewType(viewModelType, context)
                    If vt IsNot Nothing Then
                        Return vt
                    End If
                Next

                Return Nothing
            End Function

        End Class
    End Namespace
