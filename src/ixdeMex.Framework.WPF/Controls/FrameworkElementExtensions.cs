/*
 * Extension methods that run code, complete a task or emit an observable value when a
 * FrameworkElement's Loaded, Unloaded or Initialized event fires. Each Loaded helper first checks
 * IsLoaded, so a caller that arrives after loading is not left waiting for an event that has
 * already passed. The BindTo helpers set a binding only when
 * DependencyObjectExtensions.HasNonDefaultValue reports no existing value on the target property.
 */
using System;
using System.Threading.Tasks;
using System.Windows;

using System.Reactive;
using System.Reactive.Linq;
using System.Linq;

namespace ixdeMex.Framework.WPF.Controls
{
    public static class FrameworkElementExtensions
    {
        public static void OnLoaded(this FrameworkElement target, Action method)
        {
            if (target.IsLoaded) 
            { 
                method();
            }
            else
            {
                // The handler is declared as null first so the lambda can refer to itself and
                // unsubscribe after its first call, making it run once.
                RoutedEventHandler onLoaded = null;
                onLoaded = (s, e) =>
                {
                    method();
                    target.Loaded -= onLoaded;
                };

                target.Loaded += onLoaded;
            }
        }

        public static Task OnLoadedAsync(this FrameworkElement target)
        {
            // An already loaded element gets a completed task, so an await after loading returns
            // at once.
            if (target.IsLoaded) return Task.CompletedTask;


            var t = new TaskCompletionSource<object>();
            RoutedEventHandler onLoaded = null;
            onLoaded = (s, e) =>
            {
                // Completion comes before unsubscribing. The handler runs at most once, because it
                // removes itself, so SetResult is never called a second time.
                t.SetResult(null);
                target.Loaded -= onLoaded;
            };

            target.Loaded += onLoaded;
            return t.Task;
        }

        public static IObservable<Unit> WhenLoaded(this FrameworkElement target)
        {
            // These two branches behave differently. A loaded element yields one value and then
            // completes. Otherwise the sequence emits on every later Loaded event and never
            // completes, so the subscriber must dispose the subscription to detach the handler.
            if ((target.IsLoaded))
            {
                return Observable.Return(Unit.Default);
            }
            return Observable.FromEventPattern<RoutedEventHandler, RoutedEventArgs>(x => target.Loaded += x, x => target.Loaded -= x)
                             .Select(_ => Unit.Default);
        }

        public static IObservable<Unit> WhenUnloaded(this FrameworkElement target)
        {
            return Observable.FromEventPattern<RoutedEventHandler, RoutedEventArgs>(x => target.Unloaded += x, x => target.Unloaded -= x)
                             .Select(_ => Unit.Default);
        }

        public static IObservable<System.Reactive.EventPattern<EventArgs>> WhenInitialized(this FrameworkElement target)
        {
            return Observable.FromEventPattern<EventHandler, EventArgs>(x => target.Initialized += x, x => target.Initialized -= x);
        }

        public static void BindTo(this FrameworkElement element, DependencyProperty targetProperty, DependencyObject source, DependencyProperty sourceProperty)
        {
            // A property that already holds a non-default value, such as one set locally, keeps
            // that value and gets no binding.
            if (!DependencyObjectExtensions.HasNonDefaultValue(element, targetProperty))
            {
                element.SetBinding(targetProperty, new System.Windows.Data.Binding() { Source = source, Path = new PropertyPath(sourceProperty) });
            }
        }

        public static void BindToTemplatedParent(this FrameworkElement element, DependencyProperty target, DependencyProperty source)
        {
            if (!DependencyObjectExtensions.HasNonDefaultValue(element, target))
            {
                element.SetBinding(target, new System.Windows.Data.Binding() { RelativeSource = System.Windows.Data.RelativeSource.TemplatedParent, Path = new PropertyPath(source) });
            }
        }

        private static void BindChildToTemplatedParent(FrameworkElement element, FrameworkElement child, DependencyProperty target, DependencyProperty source)
        {
            if (child != null)
            {
                if (!DependencyObjectExtensions.HasNonDefaultValue(child, target))
                {
                    // The source is the TemplatedParent object read at call time, not a
                    // RelativeSource. The binding therefore will not follow a later change of
                    // parent, and a null parent at that moment gives a binding with a null Source.
                    child.SetBinding(target, new System.Windows.Data.Binding() { Source = element.TemplatedParent, Path = new PropertyPath(source) });
                }
            }
        }

    }
}
