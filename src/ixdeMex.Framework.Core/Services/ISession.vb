' A disposable data session: create, drop and count tables by their CLR type, save or delete
' items, and read data through typed table queries or raw query text.
Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic

Namespace Services

    Public Interface ISession
        Inherits IDisposable

        Function CreateTable(dataType As Type) As Integer

        Function DropTable(dataType As Type) As Integer

        Function Count(dataType As Type) As Long

        Function Save(item As Object) As Integer

        Function SaveAll(items As IEnumerable) As Integer

        Function Delete(item As Object) As Integer

        ''' <summary>
        ''' T must have a public parameterless constructor, as the New constraint requires.
        ''' </summary>
        Function Table(Of T As New)() As ITableQuery(Of T)

        ''' <summary>
        ''' args is a ParamArray, so argument values can follow the query text inline.
        ''' </summary>
        Function ExecuteQuery(Of T)(query As String, ParamArray args As Object()) As IEnumerable(Of T)

        Function ExecuteScalar(Of T)(query As String, ParamArray args As Object()) As T

        Sub Close()

    End Interface


End Namespace
