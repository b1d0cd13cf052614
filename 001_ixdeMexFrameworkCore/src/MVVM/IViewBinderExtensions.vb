Namespace MVVM
Public Module IViewBinderExtensions
    ''' <summary>
    ''' Each call returns a new AutoViewBinder wrapping target.
    ''' </summary>
    Public Function AutoBind(target As IViewBinder) As AutoViewBinder
        Return New AutoViewBinder(target)
    End Function
End Module
End Namespace
