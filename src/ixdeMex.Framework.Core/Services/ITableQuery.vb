' A chainable, enumerable table query: each filter, ordering, projection and paging call returns
' another ITableQuery, so calls compose before the results are enumerated or read.
Imports System
Imports System.Collections.Generic
Imports System.Linq.Expressions

Namespace Services

    Public Interface ITableQuery(Of T)
        Inherits IEnumerable(Of T)

        ''' <summary>
        ''' Projection changes the element type to TResult, so calls after it work on the projected
        ''' values.
        ''' </summary>
        Function [Select](Of TResult)(selector As Expression(Of Func(Of T, TResult))) As ITableQuery(Of TResult)

        ''' <summary>
        ''' Filters and orderings take expression trees rather than delegates, so an implementation
        ''' can inspect them instead of only running them.
        ''' </summary>
        Function Where(predicate As Expression(Of Func(Of T, Boolean))) As ITableQuery(Of T)

        Function OrderBy(Of U)(orderExpr As Expression(Of Func(Of T, U))) As ITableQuery(Of T)

        Function OrderByDescending(Of U)(orderExpr As Expression(Of Func(Of T, U))) As ITableQuery(Of T)

        Function ThenBy(Of U)(orderExpr As Expression(Of Func(Of T, U))) As ITableQuery(Of T)

        Function ThenByDescending(Of U)(orderExpr As Expression(Of Func(Of T, U))) As ITableQuery(Of T)

        Function Take(number As Integer) As ITableQuery(Of T)

        Function Skip(number As Integer) As ITableQuery(Of T)

        Function ElementAt(index As Integer) As T

        Function First() As T

        Function FirstOrDefault() As T

        Function Count() As Integer

        ''' <summary>
        ''' Counts only the rows matching the predicate; the parameterless overload counts all rows.
        ''' </summary>
        Function Count(predicate As Expression(Of Func(Of T, Boolean))) As Integer

    End Interface

End Namespace
