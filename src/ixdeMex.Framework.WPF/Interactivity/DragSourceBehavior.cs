/*
 * Exposes the payload of a DragBehavior drag while that drag is over the element. On drag enter it
 * copies the data stored under the typeof(DragBehavior) format into Source, which binds two-way by
 * default. On leave or drop it queues a clear of Source at Input priority. _HasLeft lets an enter
 * that arrives before the queued clear cancel it.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class DragSourceBehavior : Behavior<FrameworkElement>
    {
        public DragSourceBehavior()
        {}

        public static readonly DependencyProperty SourceProperty = global::System.Windows.DependencyProperty.Register("Source", typeof(object), typeof(DragSourceBehavior), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public object Source
        {
            get
            {
                return GetValue(SourceProperty);
            }
            set
            {
                SetValue(SourceProperty, value);
            }
        }

        private bool _HasLeft;

        protected override void OnAttached()
        {
            AssociatedObject.PreviewDragEnter += OnPreviewDragEnter;
            AssociatedObject.DragLeave += OnDragLeave;
            AssociatedObject.PreviewDrop += OnDrop;
        }

        protected override void OnDetaching()
        {
            AssociatedObject.PreviewDragEnter -= OnPreviewDragEnter;
            AssociatedObject.DragLeave -= OnDragLeave;
            AssociatedObject.PreviewDrop -= OnDrop;
        }

        private void OnPreviewDragEnter(object sender, DragEventArgs e)
        {
            _HasLeft = false;
            UpdateSource(e.Data);
        }

        private void OnDragLeave(object sender, DragEventArgs e)
        {
            DeferClearSource();
        }

        private void OnDrop(object sender, DragEventArgs e)
        {
            DeferClearSource();
        }

        private void UpdateSource(IDataObject data)
        {
            System.Type type = typeof(DragBehavior);
            if (data.GetDataPresent(type))
            {
                Source = RuntimeHelpers.GetObjectValue(data.GetData(type));
            }
            else
            {
                // Data from any other kind of drag clears Source at once rather than keeping an
                // earlier payload.
                ClearSource();
            }
        }

        /// <summary>
        /// The clear is queued rather than done at once. Moving between child elements raises a
        /// leave and then an enter, which resets _HasLeft, so the queued clear does nothing and
        /// Source keeps its value. After PreviewDrop, the Drop handlers still see Source. Nothing
        /// is queued when Source is already null.
        /// </summary>
        private void DeferClearSource()
        {
            if ((object)Source is not null)
            {
                _HasLeft = true;
				Dispatcher.BeginInvoke(new Action(() =>
                {
                    if (_HasLeft)
                    {
                        ClearSource();
                    }
                }), global::System.Windows.Threading.DispatcherPriority.Input);
            }
        }

        private void ClearSource()
        {
            Source = null;
        }
    }
}
