' Extension methods for ISectionManagerViewModel(Of T). They append sections through
' InsertSection, select the first section when none is selected, and pass navigation calls to each
' section that implements INavigateFrom or INavigateTo. Exceptions from those calls are caught and
' shown as an error NotificationMessage on target.Parent instead of being rethrown.
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.Navigation
Imports System.Runtime.CompilerServices

Namespace MVVM
Public Module ISectionManagerViewModelExtensions
    <Extension>
    Public Sub SelectSectionIfRequired(Of T)(target As ISectionManagerViewModel(Of T))
        ' With no sections, FirstOrDefault gives the default of T, so SelectedSection stays
        ' Nothing for reference types.
        If (target.SelectedSection Is Nothing) Then target.SelectedSection = target.Sections.FirstOrDefault
    End Sub

    <Extension>
    Public Sub AddSection(Of T)(target As ISectionManagerViewModel(Of T), section As T)
        ' Inserting at Count appends, so appended sections get the same setup as any other call to
        ' InsertSection.
        target.InsertSection(target.Sections.Count, section)
    End Sub

    <Extension>
    Public Sub AddSections(Of T)(target As ISectionManagerViewModel(Of T), sections As IEnumerable(Of T))
        If (sections Is Nothing) Then Throw New ArgumentNullException("sections")
        For Each section In sections
            target.AddSection(section)
        Next
    End Sub

    <Extension>
    Public Sub CloseAllSections(Of T)(target As ISectionManagerViewModel(Of T))
        ' Each section's error is caught on its own, so the other sections still get
        ' OnNavigatedFrom. If several fail, only the last message is left on Parent.Notification.
        For Each section In target.Sections.OfType(Of INavigateFrom)
            Try
                section.OnNavigatedFrom()
            Catch ex As Exception
                target.Parent.Notification = New NotificationMessage(ex.Message, NotificationMessageType.Error, Nothing)
            End Try
        Next
    End Sub

    <Extension> Public Async Function NavigateToAllSections(Of T)(target As ISectionManagerViewModel(Of T)) As Task
        ' ToList starts every LoadNavigate before awaiting, so the loads run at the same time.
        ' Awaiting WhenAll rethrows just one inner exception, so only one failure message is
        ' shown.
        Dim SectionLoadTasks = target.Sections.OfType(Of INavigateTo).Select(Function(x) x.LoadNavigate).ToList

        Try
            Await Task.WhenAll(SectionLoadTasks)
        Catch ex As Exception
            target.Parent.Notification = New NotificationMessage(ex.Message, NotificationMessageType.Error, Nothing)
        End Try
    End Function
End Module
End Namespace
