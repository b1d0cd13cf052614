' Extensions on IViewBinder: one wraps the binder in a new AutoViewBinder, the other turns generic
' type arguments into the Type-based BindView call.
Namespace MVVM
Public Module IViewBinderExtensions
    <Global.System.Runtime.CompilerServices.Extension()>
    Public Function AutoBind(target As IViewBinder) As AutoViewBinder
        Return New AutoViewBinder(target)
    End Function

    ''' <summary>
    ''' Binds TViewModel to TView on target.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.Extension()>
    Public Sub BindView(Of TViewModel, TView)(target As IViewBinder)
        target.BindView(GetType(TViewModel), GetType(TView))
    End Sub
End Module
End Namespace
