' A fluent helper assigns a parent page to an object and returns that same object for chaining.
Namespace MVVM
Public Module IHasParentPageExtensions

#Region "methods"

   <System.Runtime.CompilerServices.Extension()>
   Public Function WithParent(Of T As IHasParentPage)(ByVal source As T, ByVal parent As IPage) As T
      source.Parent = parent
      Return source
   End Function

#End Region

End Module
End Namespace
