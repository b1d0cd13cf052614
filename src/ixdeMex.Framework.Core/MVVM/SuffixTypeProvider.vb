Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection

Namespace MVVM
Public Class SuffixTypeProvider
   Implements ITypeProvider

            Private ReadOnly _Types As List(Of Type)

            ''' <summary>
            ''' A null assembly becomes a null sequence through ?., so the other constructor throws
            ''' ArgumentNullException for availableViewModelTypes.
            ''' </summary>
            Public Sub New(viewModelAssembly As Assembly, suffix As String)
                Me.New(viewModelAssembly?.GetTypes(), suffix)
            End Sub

            ''' <summary>
            ''' The filter runs once here, because ToList forces it. EndsWith uses case-sensitive,
            ''' culture-sensitive matching, so "mainviewmodel" does not match "ViewModel".
            ''' </summary>
            Public Sub New(availableViewModelTypes As IEnumerable(Of Type), suffix As String)
                If availableViewModelTypes Is Nothing Then
                    Throw New ArgumentNullException(NameOf(availableViewModelTypes))
                End If

                ' Keeps non-generic classes whose name ends with suffix, except one named exactly
                ' suffix. With "ViewModel", "MainViewModel" stays and "ViewModel" does not.
                Me._Types = availableViewModelTypes _
    .Where(Function(x) x.IsClass AndAlso Not x.IsGenericType AndAlso x.Name.EndsWith(suffix) AndAlso x.Name <> suffix) _
    .ToList()
            End Sub

            ''' <summary>
            ''' Returns the same list built in the constructor on every call, with no re-filtering.
            ''' </summary>
            Public Function GetTypes() As IEnumerable(Of Type) Implements ITypeProvider.GetTypes
                Return Me._Types
            End Function

        End Class
    End Namespace
