/*
 * Base for visual elements that draw one chart series: it holds the series only weakly, binds its
 * own visibility to the series' IsVisible flag, and relays the series' property changes and axis
 * updates as its own events. Drawn children live in a private visual collection exposed to
 * subclasses. When the element is reparented it looks up the enclosing ChartView and reports the
 * change through OnChartUpdated. A hover tooltip is created on demand and reused until it is
 * closed.
 */
using System;
using ixdeMex.Framework.Core.Threading;
using System.ComponentModel;
using System.Windows.Media;
using System.Windows;
using ixdeMex.Framework.Core;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using System.Windows.Data;
using System.Windows.Controls;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    public abstract class SeriesElementBase : FrameworkElement
    {
        #region Dependency Properties
        /// <summary>
        /// The change callback forwards the old and new templates to the instance's
        /// OnToolTipTemplateChanged.
        /// </summary>
        public static readonly DependencyProperty ToolTipTemplateProperty
            = DependencyProperty.Register(nameof(ToolTipTemplate), typeof(DataTemplate), typeof(SeriesElementBase)
                , new FrameworkPropertyMetadata((DataTemplate)null, (d, e) =>
                {
                    var tmp = ((SeriesElementBase)d);
                    tmp.OnToolTipTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
                })
                );

        public event AxisUpdatedEventHandler AxisUpdated;
        public event SeriesPropertyChangedEventHandler SeriesPropertyChanged;

        private SeriesToolTip _ToolTip;
        /// <summary>
        /// Weak, so this element does not keep the series alive; Series then returns null once the
        /// series is collected.
        /// </summary>
        private readonly System.WeakReference<ISeries> _SeriesReference;
        private ChartView _Chart;
        private VisualCollection _Children;
        #endregion

        #region Constructor
        public SeriesElementBase(ISeries series) : base()
        {
            _Children = new VisualCollection(this);
            _SeriesReference = new System.WeakReference<ISeries>(series);

            // Visibility tracks the series' IsVisible flag through the converter.
            this.SetBinding(VisibilityProperty, new Binding(nameof(ISeries.IsVisible))
            {
                Source = series,
                Converter = new VisibleIfTrueConverter(),
            });

            // The weak event manager keeps the series from holding this element alive, and the
            // empty property name subscribes to every property change.
            System.ComponentModel.PropertyChangedEventManager.AddHandler(series, OnSeriesPropertyChanged, string.Empty);
        }
        #endregion

        #region Properties
        internal ISeries Series
        {
            get
            {
                ISeries tmp = null;
                _SeriesReference.TryGetTarget(out tmp);
                return tmp;
            }
        }

        protected ChartView Chart => _Chart;

        protected VisualCollection Children => _Children;
        /// <summary>
        /// Together with GetVisualChild this lets WPF find and render the children held in the
        /// collection.
        /// </summary>
        protected override int VisualChildrenCount => _Children.Count;

        #endregion

        #region Method Overrides
        protected override Visual GetVisualChild(int index) => _Children[index];
        #endregion

        #region Properties
        public DataTemplate ToolTipTemplate
        {
            get
            {
                return (DataTemplate)this.GetValue(ToolTipTemplateProperty);
            }
            set
            {
                this.SetValue(ToolTipTemplateProperty, value);
            }
        }

        #endregion

        private void OnToolTipTemplateChanged(DataTemplate oldValue, DataTemplate newValue)
        {

        }

        internal virtual void OnAxisUpdated()
        {
            AxisUpdated?.Invoke(this, EventArgs.Empty);
        }

        protected virtual void OnSeriesPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Relays the sender and arguments unchanged to SeriesPropertyChanged listeners.
            SeriesPropertyChanged?.Invoke(RuntimeHelpers.GetObjectValue(sender) as object, e as System.ComponentModel.PropertyChangedEventArgs);
        }

        #region Tooltip
        /// <summary>
        /// The tooltip is built once, with the series as data and the current template; later
        /// template changes reach it only after CloseToolTip discards it. Each call repositions it
        /// at the mouse and shows it, then activates the owning window if there is one.
        /// </summary>
        protected void ShowToolTip()
        {
            var window = Window.GetWindow(this);
            if (_ToolTip is null)
            {
                _ToolTip = new SeriesToolTip(this)
                {
                    DataContext = Series,
                    ContentTemplate = ToolTipTemplate,
                };
            }
            _ToolTip.SetToMousePosition(5, 5);
            _ToolTip.Show();

            if (window != null)
            {
                window.Activate();
            }

        }
        protected void CloseToolTip()
        {
            if (_ToolTip != null)
            {
                _ToolTip.Close();
                _ToolTip = null;
            }
        }
        #endregion

        #region Protected methods
        /// <summary>
        /// The ChartView found among the ancestors becomes Chart, and subclasses receive the
        /// previous and new values through OnChartUpdated.
        /// </summary>
        protected override void OnVisualParentChanged(DependencyObject oldParent)
        {
            base.OnVisualParentChanged(oldParent);

            ChartView oldChart = Chart;
            _Chart = TreeHelper.FindParent<ChartView>(this);
            OnChartUpdated(oldChart, Chart);
        }

        protected virtual void OnChartUpdated(ChartView oldValue, ChartView newValue)
        {

        }
        #endregion


        #region Event delegate
        public delegate void AxisUpdatedEventHandler(object sender, EventArgs e);
        #endregion

        #region Event delegate
        public delegate void SeriesPropertyChangedEventHandler(object sender, PropertyChangedEventArgs e);
        #endregion
    }
}
