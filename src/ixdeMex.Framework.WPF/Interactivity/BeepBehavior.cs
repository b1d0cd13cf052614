/*
 * Beeps through the console at a fixed period while Play is true and Interval is positive, and
 * stays silent otherwise. When the element loads, the two property streams are combined into one
 * on/off flag. Each flag value maps to either an empty sequence or a timer, and Switch drops the
 * previous timer so only the latest choice ticks. Ticks move to the dispatcher before Console.Beep
 * runs, and the whole subscription is disposed when the element unloads.
 */
using System;
using System.Reactive;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class BeepBehavior : BehaviorBase<FrameworkElement>
    {
        #region Fields

        /// <summary>
        /// Holds the subscription built in OnLoaded; it is null before the first load and after
        /// each unload.
        /// </summary>
        private SerialDisposable _Disposable;

        private static DependencyProperty _IntervalProperty = DependencyProperty.Register(nameof(Interval), typeof(TimeSpan), typeof(BeepBehavior),
                                                                                          new FrameworkPropertyMetadata(TimeSpan.FromSeconds(2)));

        private static DependencyProperty _PlayProperty = DependencyProperty.Register(nameof(Play), typeof(bool), typeof(BeepBehavior), new FrameworkPropertyMetadata(false));

        #endregion

        #region

        #region Constructors

        public BeepBehavior()
        {
        }

        #endregion

        #endregion

        #region Properties

        #region Public Properties

        public static DependencyProperty IntervalProperty => _IntervalProperty;

        public TimeSpan Interval
        {
            get { return (TimeSpan) GetValue(IntervalProperty); }
            set { SetValue(IntervalProperty, value); }
        }

        public static DependencyProperty PlayProperty => _PlayProperty;

        public bool Play
        {
            get { return (bool) GetValue(PlayProperty); }
            set { SetValue(PlayProperty, value); }
        }

        #endregion

        #endregion

        #region Methods

        #region Protected Methods

        protected override void OnLoaded()
        {
            // Rebuilt on every load, because BehaviorBase calls OnLoaded again after each reload.
            // The combined stream only starts producing once both property streams have produced a
            // value.
            _Disposable = new SerialDisposable
                          {
                              Disposable =
                                  this.WhenPropertyValueChanged(x => x.Interval)
                                      .CombineLatest(this.WhenPropertyValueChanged(x => x.Play), (interval, play) => interval > TimeSpan.Zero && play)
                                      .Select(play =>
                                              {
                                                  if (!play)
                                                  {
                                                      return Observable.Empty<Unit>();
                                                  }

                                                  // Interval is read when the flag is produced, and
                                                  // each Interval value yields a new flag, so a fresh
                                                  // timer replaces the old one. Example: Interval 2 s
                                                  // with Play true beeps every 2 s.
                                                  return Observable.Interval(Interval)
                                                                   .ToUnit();
                                              })
                                      .Switch()
                                      .ObserveOnDispatcher()
                                      .Subscribe(_ => { Console.Beep(); })
                          };
        }

        protected override void OnUnloaded()
        {
            // Disposing ends the Switch, so any running timer stops.
            _Disposable?.Dispose();
            _Disposable = null;
        }

        #endregion

        #endregion
    }
}
