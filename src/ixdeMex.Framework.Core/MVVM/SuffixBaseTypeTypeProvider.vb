' Selects view-model candidates by both name and inheritance. From an assembly or a type sequence
' it keeps the non-generic classes whose name ends with a suffix and that are assignable to a base
' type; the list is computed once and GetTypes returns it unchanged.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection

Namespace MVVM
Public Class SuffixBaseTypeTypeProvider
   Implements ITypeProvider

            Private ReadOnly _Types As List(Of Type)

            Public Sub New(viewModelAssembly As Assembly, suffix As String, baseType As Type)
                Me.New(viewModelAssembly?.GetTypes(), suffix, baseType)
            End Sub

            Public Sub New(availableViewModelTypes As IEnumerable(Of Type), suffix As String, baseType As Type)
                If availableViewModelTypes Is Nothing Then
                    Throw New ArgumentNullException(NameOf(availableViewModelTypes))
                End If

                If String.IsNullOrEmpty(suffix) Then
                    Throw New ArgumentException("cannot be null or empty", NameOf(suffix))
                End If

                If baseType Is Nothing Then
                    Throw New ArgumentNullException(NameOf(baseType))
                End If

                ' Name <> suffix drops a class named exactly the suffix: with suffix ViewModel,
                ' OrderViewModel is kept but ViewModel is not. EndsWith here is culture-sensitive
                ' and case-sensitive.
                Me._Types = availableViewModelTypes _
    .Where(Function(x) x.IsClass AndAlso Not x.IsGenericType AndAlso x.Name.EndsWith(suffix) AndAlso x.Name <> suffix AndAlso baseType.IsAssignableFrom(x)) _
    .ToList()
            End Sub

            Public Function GetTypes() As IEnumerable(Of Type) Implements ITypeProvider.GetTypes
                Return Me._Types
            End Function

        End Class
    End Namespace
