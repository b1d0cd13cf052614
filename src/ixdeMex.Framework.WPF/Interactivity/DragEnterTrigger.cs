using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Represents a trigger that reacts to the drag and enter attached event.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public class DragEnterTrigger : TriggerBase<FrameworkElement>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DragEnterTrigger"/> class.
        /// </summary>
        public DragEnterTrigger()
        {
        }

        /// <summary>
        /// Called after the trigger is attached to an AssociatedObject.
        /// </summary>
        protected override void OnAttached()
        {
            // Preview fires on every entry, including moves between child elements, so the actions
            // may run several times per drag.
            AssociatedObject.PreviewDragEnter += new DragEventHandler(OnPreviewDragEnter);
        }

        /// <summary>
        /// Called when the trigger is being detached from its AssociatedObject, but before it has actually occurred.
        /// </summary>
        protected override void OnDetaching()
        {
            AssociatedObject.PreviewDragEnter -= new DragEventHandler(OnPreviewDragEnter);
        }

        private void OnPreviewDragEnter(object sender, DragEventArgs e)
        {
            // The actions receive no parameter; the drag data is not passed on.
            InvokeActions(null);
        }
    }
}
