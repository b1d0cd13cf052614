Imports DynamicData

Namespace ixdeMex.Launcher.Services

  Public Interface IProjectsService

    ''' <summary>
    ''' Folders come back as a DynamicData observable cache keyed by a Long, so callers can
    ''' subscribe to changes rather than taking a one-time list.
    ''' </summary>
    Function GetFoldersAsync() As Task(Of IObservableCache(Of ProjectFolder, Long))
    ''' <summary>
    ''' Callers that omit suppressUpdate pass False.
    ''' </summary>
    Function SaveFolderAsync(folder As ProjectFolder, Optional suppressUpdate As Boolean = False) As Task
    ''' <summary>
    ''' The deleteProjects flag is passed alongside the folder being deleted.
    ''' </summary>
    Function DeleteFolderAsync(folder As ProjectFolder, deleteProjects As Boolean) As Task

    ''' <summary>
    ''' Projects use the same cache shape as folders, also keyed by Long.
    ''' </summary>
    Function GetProjectsAsync() As Task(Of IObservableCache(Of Project, Long))
    Function SaveProjectAsync(project As Project) As Task
    Function DeleteProjectAsync(project As Project) As Task

  End Interface

End Namespace
