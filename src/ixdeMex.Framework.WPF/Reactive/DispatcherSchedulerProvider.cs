/*
 * Supplies Rx schedulers: MainThread runs work on the dispatcher of Application.Current, captured
 * at construction, and Background runs it on the task pool. It must be built after the WPF
 * Application exists.
 */
using System.Reactive;
using System.Reactive.Concurrency;
using System.Windows;

namespace ixdeMex.Framework.WPF.Reactive
{

    public class DispatcherSchedulerProvider : ISchedulerProvider
	{
        private IScheduler _MainThread;
        private IScheduler _Background;

        public DispatcherSchedulerProvider()
        {
            _MainThread = new DispatcherScheduler(Application.Current.Dispatcher);
            _Background = TaskPoolScheduler.Default;
        }

        public IScheduler MainThread => _MainThread;

        public IScheduler Background => _Background;
    }
}
