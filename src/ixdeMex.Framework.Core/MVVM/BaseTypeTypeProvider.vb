' Builds a fixed list of candidate types from an assembly or any type sequence, keeping the
' non-generic classes assignable to a given base type; every GetTypes call returns that same list.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection

Namespace MVVM
Public Class BaseTypeTypeProvider
   Implements ITypeProvider

            Private ReadOnly _Types As List(Of Type)

            Public Sub New(viewModelAssembly As Assembly, baseType As Type)
                Me.New(viewModelAssembly?.GetTypes(), baseType)
            End Sub

            Public Sub New(availableViewModelTypes As IEnumerable(Of Type), baseType As Type)
                If availableViewModelTypes Is Nothing Then
                    Throw New ArgumentNullException(NameOf(availableViewModelTypes))
                End If

                If baseType Is Nothing Then
                    Throw New ArgumentNullException(NameOf(baseType))
                End If

                ' Filtering runs only once, here. Abstract classes and the base type itself also
                ' pass, since both are classes assignable to the base type, so consumers must
                ' filter further if needed.
                Me._Types = availableViewModelTypes _
    .Where(Function(x) x.IsClass AndAlso Not x.IsGenericType AndAlso baseType.IsAssignableFrom(x)) _
    .ToList()
            End Sub

            Public Function GetTypes() As IEnumerable(Of Type) Implements ITypeProvider.GetTypes
                Return Me._Types
            End Function

        End Class
    End Namespace
