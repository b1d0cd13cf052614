Imports System.Reflection

Namespace MVVM

    ''' <summary>
    ''' Binds by naming convention: each data type of the data assembly that derives from the data
    ''' base type and whose name ends with the data suffix is bound to the view type of the view
    ''' assembly with the same name stem and the view suffix (LauncherViewModel to LauncherView).
    ''' </summary>
    Public Class AutoViewBinder

        Private ReadOnly _Target As IViewBinder
        Private _DataAssembly As Assembly
        Private _ViewAssembly As Assembly
        Private _DataBaseType As Type = GetType(Object)
        Private _ViewBaseType As Type = GetType(Object)
        Private _DataSuffix As String = "ViewModel"
        Private _ViewSuffix As String = "View"

        Public Sub New(target As IViewBinder)
            If target Is Nothing Then Throw New ArgumentNullException(NameOf(target))
            _Target = target
        End Sub

        Public Function FromDataAssembly(assembly As Assembly) As AutoViewBinder
            _DataAssembly = assembly
            Return Me
        End Function

        Public Function FromViewAssembly(assembly As Assembly) As AutoViewBinder
            _ViewAssembly = assembly
            Return Me
        End Function

        Public Function OfBaseDataType(Of T)() As AutoViewBinder
            _DataBaseType = GetType(T)
            Return Me
        End Function

        Public Function OfBaseViewType(Of T)() As AutoViewBinder
            _ViewBaseType = GetType(T)
            Return Me
        End Function

        Public Function WithDataSuffix(suffix As String) As AutoViewBinder
            _DataSuffix = suffix
            Return Me
        End Function

        Public Function WithViewSuffix(suffix As String) As AutoViewBinder
            _ViewSuffix = suffix
            Return Me
        End Function

        Public Sub Bind()
            Dim dataTypes = New SuffixBaseTypeTypeProvider(_DataAssembly, _DataSuffix, _DataBaseType).GetTypes()
            Dim viewTypes = New SuffixBaseTypeTypeProvider(_ViewAssembly, _ViewSuffix, _ViewBaseType).GetTypes() _
                .Where(Function(x) Not x.IsAbstract AndAlso x.IsPublic) _
                .ToDictionary(Function(x) x.Name)
            For Each dataType As Type In dataTypes
                Dim viewType As Type = Nothing
                Dim viewName = dataType.Name.Substring(0, dataType.Name.Length - _DataSuffix.Length) & _ViewSuffix
                If viewTypes.TryGetValue(viewName, viewType) Then _Target.BindView(dataType, viewType)
            Next
        End Sub

    End Class

End Namespace
