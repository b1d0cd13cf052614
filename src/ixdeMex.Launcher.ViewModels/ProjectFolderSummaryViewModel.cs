/*
 * Presents a project folder and lets the user delete it, or move a project into it, through the
 * projects service. ID, Name and Order are copied from the ProjectFolder at construction. Name and
 * IsEditing raise change notifications, while Model keeps the original folder object that is
 * passed to the service. Both commands are disposed with the view model.
 */
using System.Threading.Tasks;
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Launcher.Services;
using ixdeMex.Framework.Core.Navigation;
using System;
using System.Reactive;
using System.Reactive.Disposables;

namespace ixdeMex.Launcher.ViewModels
{
    public class ProjectFolderSummaryViewModel : DisposableViewModel
    {
        private readonly IProjectsService _ProjectsService;
        private string _Name;
        private bool _IsEditing;
        private ProjectSummaryViewModel _ProjectToMove;

        public ProjectFolderSummaryViewModel(IProjectsService projectsService, ProjectFolder model)
        {
            this._ProjectsService = projectsService;

            this.Model = model;
            // A null model throws NullReferenceException here.
            this.ID = model.ID;
            this.Name = model.Name;
            this.Order = model.Order;

            this.DeleteCommand = this.CreateCommand(this.DeleteAsync)
                .DisposeWith(this);

            // The second argument gives the command an observable of whether ProjectToMove is
            // non-null as its condition.
            this.MoveProjectCommand = this.CreateCommand(this.MoveProjectAsync, this.WhenPropertyIsNotNull(x => x.ProjectToMove))
                .DisposeWith(this);
        }

        #region [ Commands   ]

        public IObservableCommand DeleteCommand { get; private set; }

        public IObservableCommand MoveProjectCommand { get; private set; }

        #endregion

        #region [ Properties ]

        public ProjectFolder Model { get; private set; }

        public long ID { get; private set; }

        public string Name
        {
            get { return this._Name; }
            // Changing Name here does not write the new value back to Model.
            set { this.SetValue(ref this._Name, value); }
        }

        public bool IsEditing
        {
            get { return this._IsEditing; }
            set { this.SetValue(ref this._IsEditing, value); }
        }

        public int Order { get; private set; }

        public ProjectSummaryViewModel ProjectToMove
        {
            get { return this._ProjectToMove; }
            set { this.SetValue(ref this._ProjectToMove, value); }
        }

        #endregion

        #region [ Methods    : Private ]

        private async Task DeleteAsync()
        {
            await this._ProjectsService.DeleteFolderAsync(this.Model, true);
        }

        private async Task MoveProjectAsync()
        {
            // The project's own Model is changed in place, so its Folder points at this folder
            // even before the save completes, and still does if the save fails.
            var project = this.ProjectToMove.Model;
            project.Folder = this.Model;
            await this._ProjectsService.SaveProjectAsync(project);
        }

        #endregion
    }
}
