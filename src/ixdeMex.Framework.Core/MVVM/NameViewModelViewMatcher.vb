' Maps a view-model type to a view type by name. It indexes the provider's public, non-abstract
' types by simple name once, then builds a view name from the view model's name and an optional
' context and looks that name up.
Imports System
Imports System.Collections.Generic
Imports System.Linq

Namespace MVVM
Public Class NameViewModelViewMatcher
   Implements IViewModelViewMatcher

            Private ReadOnly _ViewNameTypeMap As Dictionary(Of String, Type)

            Public Sub New(viewTypeProvider As ITypeProvider)
                If viewTypeProvider Is Nothing Then
                    Throw New ArgumentNullException(NameOf(viewTypeProvider))
                End If

                ' ToDictionary throws ArgumentException if two kept types share a simple name,
                ' even when they are in different namespaces.
                Me._ViewNameTypeMap = viewTypeProvider.GetTypes() _
    .Where(Function(x) Not x.IsAbstract AndAlso x.IsPublic) _
    .ToDictionary(Function(x) x.Name, Function(x) x)
            End Sub

            Public Function GetViewType(viewModelType As Type, Optional context As String = Nothing) As Type Implements IViewModelViewMatcher.GetViewType
                If viewModelType.IsGenericType Then
                    Return Nothing
                End If

                Dim viewTypeName = viewModelType.Name
                If viewTypeName.EndsWith("ViewModel") Then
                    ' Removes only the last five characters, so CustomerViewModel becomes
                    ' CustomerView; with context Edit the key becomes CustomerView_Edit.
                    viewTypeName = viewTypeName.Substring(0, viewTypeName.Length - 5)
                End If

                If Not String.IsNullOrEmpty(context) Then
                    viewTypeName = $"{viewTypeName}_{context}"
                End If

                Dim vt As Type = Nothing
                Me._ViewNameTypeMap.TryGetValue(viewTypeName, vt)
                Return vt
            End Function

        End Class
    End Namespace
