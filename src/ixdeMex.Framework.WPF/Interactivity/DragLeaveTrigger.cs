using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Represents a trigger that reacts to the drag and leave attached event.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public class DragLeaveTrigger : TriggerBase<FrameworkElement>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DragLeaveTrigger"/> class.
        /// </summary>
        public DragLeaveTrigger()
        {
        }

        /// <summary>
        /// Called after the trigger is attached to an AssociatedObject.
        /// </summary>
        protected override void OnAttached()
        {
            // A drop also counts as leaving, because no drag-leave follows a completed drop.
            AssociatedObject.PreviewDragLeave += new DragEventHandler(OnPreviewDragLeave);
            AssociatedObject.PreviewDrop += new DragEventHandler(OnPreviewDrop);
        }

        /// <summary>
        /// Called when the trigger is being detached from its AssociatedObject, but before it has actually occurred.
        /// </summary>
        protected override void OnDetaching()
        {
            AssociatedObject.PreviewDragLeave -= new DragEventHandler(OnPreviewDragLeave);
            AssociatedObject.PreviewDrop -= new DragEventHandler(OnPreviewDrop);
        }

        private void OnPreviewDragLeave(object sender, DragEventArgs e)
        {
            // The actions receive no parameter; the drag data is not passed on.
            InvokeActions(null);
        }

        private void OnPreviewDrop(object sender, DragEventArgs e)
        {
            InvokeActions(null);
        }
    }
}
