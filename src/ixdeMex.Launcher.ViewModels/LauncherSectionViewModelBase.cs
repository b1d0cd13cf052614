/*
 * Base for launcher sections that, on becoming active, issue a Section navigation request
 * targeting the section itself and its runtime type.
 */
using System;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Linq;
using System.Linq;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Framework.Core.MVVM;
using DynamicData.Binding;

namespace ixdeMex.Launcher.ViewModels
{
    public abstract class LauncherSectionViewModelBase : NavigatePageViewModel, ILauncherSection
    {
        public LauncherSectionViewModelBase() 
        {
            // Only changes of IsActive to true navigate; false values are filtered out, and the
            // subscription is released with the view model.
            this.WhenValueChanged(x => x.IsActive)
            .Where(x => x)
            .Select(_ => NavigationRequest.Create(NavigationType.Section, this, this.GetType(), null))
            .Subscribe(x =>
            {
                Navigate(x);
            }).DisposeWith(this);
        }
    }
}
