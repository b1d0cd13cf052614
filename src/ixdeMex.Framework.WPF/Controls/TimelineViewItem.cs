/*
 * Lays out an element along an owning TimelineView's time span, converting DateTime values into
 * horizontal offsets from the owner's current extents. PrepareContainer stores the owner and
 * subscribes to its extents event; ClearContainer reverses both, so it must follow
 * PrepareContainer.
 */
using System;
using System.Windows;
using ixdeMex.Framework.Core.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TimelineViewItem : FrameworkElement
    {
        #region Methods

        public void PrepareContainer(TimelineView owner)
        {
            _Owner = owner;
            owner.CurrentExtentsUpdated += OnCurrentExtentsUpdated;
        }

        public void ClearContainer()
        {
            _Owner.CurrentExtentsUpdated -= OnCurrentExtentsUpdated;
            _Owner = null;
        }

        /// <summary>
        /// Empty hook; subclasses override it to react when the owner's extents change.
        /// </summary>
        protected virtual void OnCurrentExtentsUpdated(object sender, EventArgs e) { }

        #endregion

        #region Functions

        public double GetScale()
        {
            if (Owner is null) return double.NaN;

            var extents = Owner.CurrentExtents;
            var width = ActualWidth;
            var timeLength = extents.EndDateTime - extents.StartDateTime;

            // Pixels per tick: 600 pixels over one second (10,000,000 ticks) gives 0.00006.
            return width / timeLength.Ticks;
        }

        public double GetScaledValue(DateTime value, double scale)
        {
            if (Owner is null) return double.NaN;

            var extents = Owner.CurrentExtents;
            var timeLength = value - extents.StartDateTime;

            // Half a second past the start with that scale gives 5,000,000 × 0.00006 = 300;
            // earlier times give negative offsets.
            return timeLength.Ticks * scale;
        }

        #endregion

        #region Properties

        protected TimelineView Owner => _Owner;
        protected bool HasValidExtents => Owner is object && !Owner.CurrentExtents.IsEmpty;

        #endregion

        /// <remarks>Does not use DependencyProperty objects.</remarks>
        private TimelineView _Owner;
    }
}
