Namespace Data

    ''' <summary>
    ''' Initialize takes the first row as the header. GetHeader and GetEntity then build instances
    ''' through caller-supplied factories. Rows are ByRef, so an implementation may change the
    ''' caller's row.
    ''' </summary>
    Public Interface IEntityHeaderMapping(Of TEntity, THeader)

        ''' <summary>
        ''' called when first row processed, should be used as a header row
        ''' </summary>
        ''' <param name="headerRow">header row</param>
        Sub Initialize(ByRef headerRow As TokenizedRow)

        ''' <summary>
        ''' extracts header from a row
        ''' </summary>
        ''' <param name="row">row</param>
        ''' <param name="headerFactory">factory used for creating header instance</param>
        ''' <returns></returns>
        Function GetHeader(ByRef row As TokenizedRow, headerFactory As Func(Of THeader)) As THeader

        ''' <summary>
        ''' extracts entity from a row
        ''' </summary>
        ''' <param name="row">row</param>
        ''' <param name="entityFactory">factory used for creating entity instance</param>
        ''' <returns></returns>
        Function GetEntity(ByRef row As TokenizedRow, entityFactory As Func(Of TEntity)) As TEntity


    End Interface

End Namespace
