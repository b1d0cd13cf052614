Imports System.Reflection


Namespace Core
''' <summary>
''' Finds types by simple name in assemblies and creates them with their parameterless constructor.
''' </summary>
Public Class PluginFactory
    ''' <summary>
    ''' Creates an Instance of a Plugin
    ''' </summary>
    Public Shared Function GetPluginInstance(Of PluginType)(ByVal Assembly As Assembly, _
                                         ByVal PluginName As String) As PluginType
        ' The first type whose Name matches wins. The namespace is ignored. Returns Nothing when
        ' no type matches.
        For Each foundType As Type In Assembly.GetTypes()
            If foundType.Name = PluginName Then
                ' The cast throws if the created object is not a PluginType.
                Return CType(Assembly.CreateInstance(foundType.FullName), PluginType)
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Gets an Instance of a given Plugin Class from it's interface and class name
    ''' </summary>
    Public Shared Function GetPluginInstance(Of PluginInterface)(ByVal PluginClassName As String) As PluginInterface

        ' Every failure is swallowed and yields Nothing, the same result as "not found".
        Try
            Dim BaseDir As New IO.DirectoryInfo(System.AppDomain.CurrentDomain.BaseDirectory)
            ' Searches all subfolders. The "ixdeMex" test covers the full path, so a base folder
            ' whose path contains it lets every DLL through.
            For Each f As IO.FileInfo In BaseDir.GetFiles("*.dll", IO.SearchOption.AllDirectories)
                If InStr(f.FullName, "ixdeMex", CompareMethod.Text) > 0 Then
                    Try
                    ' An assembly loaded with LoadFrom stays loaded for the life of the AppDomain.
                    Dim _Asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(f.FullName)

                    For Each _type As Type In _Asm.GetTypes
                        If _type.Name = PluginClassName Then
                            ' A failed creation is ignored, and the search goes on through the
                            ' remaining types and files.
                            Try
                                Return DirectCast(_Asm.CreateInstance(_type.FullName), PluginInterface)
                            Catch ex As Exception

                            End Try

                        End If

                    Next
                    Catch ex As Exception
                    End Try
                End If
            Next
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    '''  Gets an Instance of a given Plugin Class from it's assembly, interface and class name
    ''' </summary>
    ''' <remarks>ClassName Must be complete with ####Plugin e.g. "ImageryPlugin" not "Imagery"</remarks>
    Public Shared Function GetPluginInstance(Of PluginInterface)(ByVal LoadPath As String, ByVal PluginClassName As String) As PluginInterface

        Try
            ' Exceptions from loading or creation are swallowed below and yield Nothing.
            Dim _Asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(LoadPath)
            For Each m As System.Type In _Asm.GetTypes
                If m.Name = PluginClassName Then
                    Return DirectCast(_Asm.CreateInstance(m.FullName), PluginInterface)
                End If
            Next
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Gets all the available plugin names of a given type
    ''' </summary>
    ''' <param name="PluginBaseInterface">BaseInterface of the plugin e.g IcGeoTarget Or IcGeoMapProvider</param>
    ''' <param name="BaseDirectoryPath">The base directory to search in DLL's in the search will use "AllDirecories" flag DEFAULT="" causes to use AppDomain.Currentdomain.BaseDirectory</param>
    Public Shared Function GetAvailablePluginNamesList(ByVal PluginBaseInterface As String, Optional ByVal BaseDirectoryPath As String = "") As List(Of String)
        ' An empty path means the application base directory.
        If BaseDirectoryPath = "" Then
            BaseDirectoryPath = System.AppDomain.CurrentDomain.BaseDirectory
        End If
        Dim AppDirectory As New IO.DirectoryInfo(BaseDirectoryPath)
        Dim Results As New List(Of String)
        ' The Try is per file, so a DLL that fails to load or enumerate its types is skipped.
        For Each f As IO.FileInfo In AppDirectory.GetFiles("*.dll", IO.SearchOption.AllDirectories)
            Try
            For Each _type As Type In Assembly.LoadFrom(f.FullName).GetTypes()
                ' The interface is matched by name, e.g. "IcGeoTarget". A class found in several
                ' DLLs is listed more than once.
                If _type.GetInterface(PluginBaseInterface) IsNot Nothing Then
                    If _type.IsAbstract = False Then
                        Results.Add(_type.Name)
                    End If
                End If
            Next
            Catch ex As Exception
            End Try
        Next
        Return Results
    End Function

    <Obsolete("This function is Obsolete. Use GetAvailablePluginTypes(BaseDirectory as DirectoryInfo, PluginCustomAttribute as String) instead")>
    Public Shared Function GetAvailablePluginList(ByVal BaseDirectory As IO.DirectoryInfo _
                                          , ByVal FileNameFilter As String) As List(Of Type)
        Dim results As New List(Of Type)

        Dim _basedir As IO.FileInfo()
        ' Searches only the top folder, not subfolders.
        _basedir = BaseDirectory.GetFiles(FileNameFilter)
        For Each _found As IO.FileInfo In _basedir
            Dim plugins As Type() _
            = Assembly.LoadFrom(_found.FullName).GetTypes()

            For Each plugin As Type In plugins
                ' Takes names of at least 8 characters ending in "Plugin", e.g. "ImageryPlugin".
                If plugin.IsClass And Not plugin.IsAbstract And plugin.Name.Length > 7 Then
                    If plugin.Name.Substring(plugin.Name.Length - 6) = "Plugin" Then
                        results.Add(plugin)
                    End If

                End If
            Next
        Next

        Return results
    End Function

    ''' <summary>
    ''' Gets a List of all Available Plugins with a given Plugin Attribute Type
    ''' </summary>
    Public Shared Function GetAvailablePluginList(ByVal PluginAttributeType As Type, Optional ByVal BaseDirectory As IO.DirectoryInfo = Nothing) As List(Of Type)
        If BaseDirectory Is Nothing Then
            BaseDirectory = New IO.DirectoryInfo(System.AppDomain.CurrentDomain.BaseDirectory)
        End If
        Dim results As New List(Of Type)

        ' The Try is per file, so one failing DLL skips only that file.
        For Each _found As IO.FileInfo In BaseDirectory.GetFiles("*.dll", IO.SearchOption.AllDirectories)
            Try
                For Each t As Type In Assembly.LoadFrom(_found.FullName).GetTypes()
                    For Each att As Attribute In Attribute.GetCustomAttributes(t)
                        ' Only an exact type match counts, so derived attribute types are not
                        ' listed. A type carrying the attribute twice is added twice.
                        If att.GetType Is PluginAttributeType Then
                            results.Add(t)
                        End If
                    Next
                Next
            Catch ex As Exception
                'do nothing, for some reason this crashes sometimes, probably a bugged .NET Framework file in assembly
            End Try

        Next

        Return results
    End Function


End Class
End Namespace
