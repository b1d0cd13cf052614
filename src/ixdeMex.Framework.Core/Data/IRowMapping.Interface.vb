' Maps one tokenized row onto an entity; both are passed ByRef, so an implementation may replace
' either.
Namespace Data

    Public Interface IRowMapping(Of TEntity)

        Sub MapRow(ByRef entity As TEntity, ByRef row As TokenizedRow)

    End Interface

End Namespace
