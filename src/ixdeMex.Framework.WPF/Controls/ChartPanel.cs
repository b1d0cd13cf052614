/*
 * Lays out chart layers so that every child fills one shared rectangle, which is square when the
 * owner asks for it. It also keeps one AxisBackgroundPresenter child per axis in Axes in step with
 * that collection, with z-indexes that follow axis positions. The owning ChartView supplies the
 * selected tool and the border thickness. Whenever Owner or the selected tool changes, the current
 * tool is detached and a new one from ChartToolFactory is attached. Series and axis update routed
 * events go first to the current tool and then to children that implement the matching interface.
 * Mouse wheel input becomes a zoom factor passed to ChartZoomTool, and Ctrl gives finer steps.
 */
using ixdeMex.Framework.Core.Charting;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Only the measure and arrange passes are overridden, and both give every child the full panel
    /// area, so children are stacked rather than placed side by side.
    /// </summary>
    public class ChartPanel : Panel
    {

        #region "Constructors"

        /// <summary>
        /// Initializes a new instance of the <see cref="ChartPanel"/> class.
        /// </summary>
        public ChartPanel()
        {
            // Both handlers are registered on the panel itself, so these routed events reach
            // OnSeriesUpdated and OnAxisUpdated as they route through the panel.
            AddHandler(SeriesView.SeriesUpdatedEvent, new SeriesUpdatedRoutedEventHandler(OnSeriesUpdated));
            AddHandler(AxisBackgroundPresenter.AxisUpdatedEvent, new AxisUpdatedRoutedEventHandler(OnAxisUpdated));
            // A non-null background makes the whole panel area hit-testable, so wheel events also
            // fire over empty space between children.
            Background = Brushes.Transparent;
            // This creates a tool before any Owner exists, so _CurrentTool is assigned before the
            // routed-event handlers read it.
            UpdateTool();
        }

        #endregion

        /// <summary>
        /// This is plain field-backed storage: setting it raises no notification and does not
        /// trigger layout.
        /// </summary>
        private ChartSelectionView _Selection;

        internal ChartSelectionView Selection
        {
            get
            {
                return _Selection;
            }

            set
            {
                _Selection = value;
            }
        }

        /// <summary>
        /// Only UpdateTool replaces this, and it detaches the previous instance from the panel
        /// first.
        /// </summary>
        private ChartToolBase _CurrentTool;

        internal ChartToolBase CurrentTool
        {
            get
            {
                return _CurrentTool;
            }
        }

        #region "Properties"

        /// <summary>
        /// Gets a value indicating whether this instance is fine zoom.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is fine zoom; otherwise, <c>false</c>.
        /// </value>
        protected bool IsFineZoom
        {
            // Keyboard state is read live on each call, so the result reflects whether either Ctrl
            // key is down at the moment of the wheel event.
            get
            {
                return
                    Keyboard.IsKeyDown(Key.LeftCtrl) ||
                    Keyboard.IsKeyDown(Key.RightCtrl);
            }
        }


        private ChartView _Owner;

        /// <summary>
        /// Gets or sets the owner.
        /// </summary>
        /// <value>
        /// The owner.
        /// </value>
        internal ChartView Owner
        {
            get
            {
                return _Owner;
            }

            set
            {
                // The comparison is by reference, so assigning the same ChartView again does
                // nothing and the tool is rebuilt only on a real change.
                if (((object)_Owner != (object)value))
                {
                    var oldValue = default(ChartView);
                    oldValue = _Owner;
                    _Owner = value;
                    // The field is set before the callback runs, so UpdateTool reads SelectedTool
                    // from the new owner.
                    OnOwnerUpdated(oldValue, value);
                }

            }
        }


        #endregion

        #region "Dependency properties"

        /// <summary>
        /// The axes property
        /// </summary>
        public static readonly DependencyProperty AxesProperty = DependencyProperty.Register("Axes", typeof(IEnumerable<IAxis>), typeof(ChartPanel), new FrameworkPropertyMetadata(null, (DependencyObject d, DependencyPropertyChangedEventArgs e) => ((ChartPanel)d).OnAxesChanged((IEnumerable<IAxis>)e.OldValue, (IEnumerable<IAxis>)e.NewValue)));

        /// <summary>
        /// Gets or sets the axes.
        /// </summary>
        /// <value>
        /// The axes.
        /// </value>
        public IEnumerable<IAxis> Axes
        {
            get { return (IEnumerable<IAxis>)GetValue(AxesProperty); }
            set { SetValue(AxesProperty, value); }
        }

        /// <summary>
        /// Called when [axes changed].
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected virtual void OnAxesChanged(IEnumerable<IAxis> oldValue, IEnumerable<IAxis> newValue)
        {
            // CollectionChangedEventManager holds handlers weakly, so the old collection does not
            // keep the panel alive. The old subscription is removed before the presenters are
            // rebuilt.
            var oldObs = oldValue as System.Collections.Specialized.INotifyCollectionChanged;
            if ((oldObs != null))
            {
                System.Collections.Specialized.CollectionChangedEventManager.RemoveHandler(oldObs, OnAxesCollectionChanged);
            }

            // Presenters are rebuilt from the Axes property, which already holds newValue at this
            // point. A null collection leaves no axis presenters.
            ResetAxisBackgrounds();

            var newObs = newValue as System.Collections.Specialized.INotifyCollectionChanged;
            if ((newObs != null))
            {
                System.Collections.Specialized.CollectionChangedEventManager.AddHandler(newObs, OnAxesCollectionChanged);
            }

        }


        /// <summary>
        /// Handles the CollectionChanged event of the Axes control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Collections.Specialized.NotifyCollectionChangedEventArgs"/> instance containing the event data.</param>
        private void OnAxesCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {

            // Add and Replace use the collection's starting index as the first new z-index, so
            // adding two axes at index 3 gives z-indexes 3 and 4. Move only renumbers z-indexes in
            // the current Children order and does not reorder the presenters.
            switch (e.Action)
            {

                case System.Collections.Specialized.NotifyCollectionChangedAction.Add:
                    AddAxisBackgrounds(e.NewItems.Cast<IAxis>(), e.NewStartingIndex);
                    break;
                case System.Collections.Specialized.NotifyCollectionChangedAction.Remove:
                    RemoveAxisBackgrounds(e.OldItems.Cast<IAxis>(), e.OldStartingIndex);
                    break;
                case System.Collections.Specialized.NotifyCollectionChangedAction.Replace:
                    RemoveAxisBackgrounds(e.OldItems.Cast<IAxis>(), e.OldStartingIndex);
                    AddAxisBackgrounds(e.NewItems.Cast<IAxis>(), e.NewStartingIndex);
                    break;
                case System.Collections.Specialized.NotifyCollectionChangedAction.Move:
                    UpdateAxisZIndexes();
                    break;
                case System.Collections.Specialized.NotifyCollectionChangedAction.Reset:
                    ResetAxisBackgrounds();
                    break;

            }

        }


        /// <summary>
        /// The is zooming property key
        /// </summary>
        static readonly DependencyPropertyKey IsZoomingPropertyKey = DependencyProperty.RegisterReadOnly("IsZooming", typeof(bool), typeof(ChartPanel), new FrameworkPropertyMetadata(false, (DependencyObject d, DependencyPropertyChangedEventArgs e) => ((ChartPanel)d).OnIsZoomingUpdated(Conversions.ToBoolean(e.OldValue), Conversions.ToBoolean(e.NewValue))));

        /// <summary>
        /// The is zooming property
        /// </summary>
        public static readonly DependencyProperty IsZoomingProperty = IsZoomingPropertyKey.DependencyProperty;

        /// <summary>
        /// Gets a value indicating whether this instance is zooming.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is zooming; otherwise, <c>false</c>.
        /// </value>
        public bool IsZooming
        {
            // The value is stored as a boxed bool, which Conversions.ToBoolean unboxes.
            get { return Conversions.ToBoolean(GetValue(IsZoomingProperty)); }
            // Because this is a read-only dependency property, it can be set only through the
            // private key, which means only by code inside this assembly.
            internal set { SetValue(IsZoomingPropertyKey, value); }
        }

        /// <summary>
        /// Called when [is zooming updated].
        /// </summary>
        /// <param name="oldValue">if set to <c>true</c> [old value].</param>
        /// <param name="newValue">if set to <c>true</c> [new value].</param>
        private void OnIsZoomingUpdated(bool oldValue, bool newValue)
        {
            // The handler is copied to a local so that removing it between the null check and the
            // call cannot cause a null invocation. WPF runs this callback only when the value
            // actually changes.
            var ev = ZoomingUpdated;
            if ((ev != null))
            {
                ev(this, EventArgs.Empty);
            }
        }
        #endregion

        #region "Events"

        /// <summary>
        /// Zooming updated event handler
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        public delegate void ZoomingUpdatedEventHandler(object sender, EventArgs e);

        /// <summary>
        /// Occurs when [zooming updated].
        /// </summary>
        public event ZoomingUpdatedEventHandler ZoomingUpdated;

        #endregion

        /// <summary>
        /// Called when [owner updated].
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        private void OnOwnerUpdated(ChartView oldValue, ChartView newValue)
        {
            UpdateTool();
        }

        internal void SelectedToolUpdated(ChartTool oldValue, ChartTool newValue)
        {
            UpdateTool();
        }

        /// <summary>
        /// Updates the tool.
        /// </summary>
        private void UpdateTool()
        {
            var oldToolPresenter = _CurrentTool;
            if ((oldToolPresenter != null))
            {
                oldToolPresenter.DetachPanel();
            }

            // When there is no Owner, the factory receives default(ChartTool).
            var newToolType = default(ChartTool);
            if ((Owner != null))
            {
                newToolType = Owner.SelectedTool;
            }

            // The new tool is attached right after creation, so the panel always has exactly one
            // attached tool once this method returns.
            _CurrentTool = ChartToolFactory.Create(newToolType);
            _CurrentTool.AttachPanel(this);

        }

        protected override Size MeasureOverride(Size availableSize)
        {
            // Square mode clamps both sides to the smaller one; for example, 400 by 300 becomes
            // 300 by 300 before any child is measured.
            if ((Owner != null) && Owner.IsSquare)
            {
                availableSize.Width = Math.Min(availableSize.Width, availableSize.Height);
                availableSize.Height = availableSize.Width;
            }

            var childSize = default(Size);
            foreach (UIElement child in InternalChildren)
            {
                child.Measure(availableSize);
                childSize.Width = Math.Max(childSize.Width, child.DesiredSize.Width);
                childSize.Height = Math.Max(childSize.Height, child.DesiredSize.Height);
            }

            // Only an infinite dimension falls back to the largest child size. A finite constraint
            // is returned unchanged, so the panel claims all of the space offered.
            if (double.IsInfinity(availableSize.Width))
            {
                availableSize.Width = childSize.Width;
            }

            if (double.IsInfinity(availableSize.Height))
            {
                availableSize.Height = childSize.Height;
            }

            return availableSize;
        }


        protected override Size ArrangeOverride(Size finalSize)
        {
            if ((Owner != null) && Owner.IsSquare)
            {
                finalSize.Width = Math.Min(finalSize.Width, finalSize.Height);
                finalSize.Height = finalSize.Width;
            }

            // Every child is arranged in the same rectangle at the origin, so the layers overlap
            // exactly.
            var rect = new Rect(finalSize);
            foreach (UIElement child in InternalChildren)
            {
                child.Arrange(rect);
            }

            return finalSize;
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            // Without axes, the event is left unhandled and the base method is not called.
            if ((Axes != null) && Axes.Count() != 0)
            {

                // As a worked example, one notch up gives a Delta of 120, which becomes 0.12, or
                // 0.012 with Ctrl. The factor passed on is then 0.88 (0.988 with Ctrl), and one
                // notch down gives 1.12 (1.012 with Ctrl).
                var delta = e.Delta * 0.001;
                if (IsFineZoom)
                {
                    delta = delta / 10;
                }

                // previous delta is negative if wheel rotated auto, so we need to reverse
                delta = 1 - delta;
                // The zoom is centred on the pointer position in panel coordinates.
                var center = e.GetPosition(this);
                ChartZoomTool.Zoom(this, center, delta);

                // Marking the event handled stops further processing by handlers that ignore
                // handled events.
                e.Handled = true;
                base.OnMouseWheel(e);

            }
        }

        /// <summary>
        /// Adds the axis backgrounds.
        /// </summary>
        /// <param name="axes">The axes.</param>
        /// <param name="index">The index.</param>
        private void AddAxisBackgrounds(IEnumerable<IAxis> axes, int index)
        {
            if (axes != null)
            {

                foreach (var axis in axes)
                {
                    // Each presenter's z-index is its axis's position, counting up from index one
                    // per axis.
                    var backgroundPresenter = new AxisBackgroundPresenter { Axis = axis };
                    backgroundPresenter.SetValue(ZIndexProperty, index);
                    // The binding source is whatever Owner is at the moment the presenter is
                    // created.
                    backgroundPresenter.SetBinding(AxisBackgroundPresenter.ChartBorderThicknessProperty, new Binding(ChartView.ChartBorderThicknessProperty.Name) { Source = Owner });
                    this.Children.Add(backgroundPresenter);
                    index += 1;
                }

            }
        }


        /// <summary>
        /// Removes the axis backgrounds.
        /// </summary>
        /// <param name="axes">The axes.</param>
        /// <param name="index">The index.</param>
        private void RemoveAxisBackgrounds(IEnumerable<IAxis> axes, int index)
        {
            if (axes != null)
            {

                // A snapshot list is searched so that a presenter already matched is not matched
                // again, which matters when the same axis appears twice.
                var backgroundPresenters = Children.OfType<AxisBackgroundPresenter>().ToList();
                foreach (var axis in axes)
                {
                    // Presenters are matched by axis reference. First throws
                    // InvalidOperationException when no presenter holds the axis.
                    var backgroundPresenter = backgroundPresenters.Where(x => (x.Axis == axis)).First();
                    this.Children.Remove(backgroundPresenter);
                    backgroundPresenters.Remove(backgroundPresenter);
                }

                // The remaining presenters are renumbered 0, 1, 2 and so on in Children order,
                // which closes the gaps left by removed ones.
                UpdateAxisZIndexes();

            }
        }


        /// <summary>
        /// Updates the axis Z indexes.
        /// </summary>
        private void UpdateAxisZIndexes()
        {
            int i = 0;
            // Numbering follows Children order, not Axes order, and skips children that are not
            // axis presenters.
            foreach (var backgroundPresenter in InternalChildren.OfType<AxisBackgroundPresenter>())
            {
                backgroundPresenter.SetValue(ZIndexProperty, i);
                i += 1;
            }
        }


        /// <summary>
        /// Resets the axis backgrounds.
        /// </summary>
        private void ResetAxisBackgrounds()
        {
            // Existing axis presenters are cleared first, then rebuilt from Axes with z-indexes
            // starting at 0.
            this.RemoveChildren<AxisBackgroundPresenter>();
            this.AddAxisBackgrounds(Axes, 0);
        }


        private void OnSeriesUpdated(object sender, SeriesUpdatedRoutedEventArgs e)
        {
            // The current tool sees the event first, then each child implementing ISeriesUpdated,
            // in Children order.
            _CurrentTool.OnSeriesUpdated(sender, e);
            foreach (ISeriesUpdated child in InternalChildren.OfType<ISeriesUpdated>())
            {
                child.OnSeriesUpdated(sender, e);
            }
        }

        private void OnAxisUpdated(object sender, AxisUpdatedRoutedEventArgs e)
        {
            // Dispatch works the same way as for series updates: the tool first, then each
            // IAxisUpdated child in Children order.
            _CurrentTool.OnAxisUpdated(sender, e);
            foreach (IAxisUpdated child in InternalChildren.OfType<IAxisUpdated>())
            {
                child.OnAxisUpdated(sender, e);
            }
        }


    }
}
