/*
 * Lets the user drag a FrameworkElement with the left mouse button while a floating DragWindow
 * follows the cursor during a WPF DragDrop operation. A left-button press records the start point
 * both in screen units and in element coordinates. A later move with the button still down that
 * passes the tolerance starts the drag. StartDrag builds and shows the window and runs DoDragDrop
 * with Content stored under the typeof(DragBehavior) format. It moves the window on each
 * QueryContinueDrag and cleans up once DoDragDrop returns. IsDragging is true only inside
 * StartDrag, and each change is mirrored to DragDropAction and to the IsDraggingUpdated event.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Interactivity;
using System.Windows.Media;
using ixdeMex.Framework.WPF.Controls;
using ixdeMex.Framework.WPF.Controls.Primitives;
using ContentControl = System.Windows.Controls.ContentControl;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class DragBehavior : Behavior<FrameworkElement>
    {
		public delegate void IsDraggingUpdatedEventHandler(object sender, EventArgs e);
        private IsDraggingUpdatedEventHandler IsDraggingUpdatedEvent;

        /// <summary>
        /// Device-to-screen transform of the element's window, taken at mouse-down and passed to
        /// DragWindow.GetMouseScreenPosition for every cursor reading. EndDrag and OnDetaching
        /// reset it to default.
        /// </summary>
        private Matrix _Transform;

        private DragWindow _DragWindow;

        /// <summary>
        /// Screen position of the press that armed a drag. Null means no drag can start: there has
        /// been no press, no presentation source, the button was released, or a drag has ended.
        /// </summary>
        private Point? _InitialMousePosition;

        private Point _InitialObjectPosition;

        private double _HorizontalTolerance;

        private double _VerticalTolenrance;

        public DragBehavior()
        {
            // Defaults to the system's minimum drag distances. These are plain properties rather
            // than dependency properties, so markup can set them but cannot bind them.
            HorizontalTolerance = SystemParameters.MinimumHorizontalDragDistance;
            VerticalTolenrance = SystemParameters.MinimumVerticalDragDistance;
            // An empty Binding has no path or source, so Content follows the data context the
            // behavior inherits once attached; setting Content locally replaces this binding.
            BindingOperations.SetBinding(this, ContentProperty, new System.Windows.Data.Binding());
        }

        public event IsDraggingUpdatedEventHandler IsDraggingUpdated
        {
            // Lock-free add: combines with the current list and publishes with CompareExchange. It
            // retries whenever another thread changed the delegate in between, so no concurrent
            // add or remove is lost.
            add
            {
                IsDraggingUpdatedEventHandler current = IsDraggingUpdatedEvent;
                IsDraggingUpdatedEventHandler comparand;
                do
                {
                    comparand = current;
                    IsDraggingUpdatedEventHandler typedCombinedDelegate = (IsDraggingUpdatedEventHandler)Delegate.Combine(comparand, value);
                    current = System.Threading.Interlocked.CompareExchange(ref IsDraggingUpdatedEvent, typedCombinedDelegate, comparand);
                }
                while (!ReferenceEquals(current, comparand));
            }
            remove
            {
                IsDraggingUpdatedEventHandler current = IsDraggingUpdatedEvent;
                IsDraggingUpdatedEventHandler comparand;
                do
                {
                    comparand = current;
                    IsDraggingUpdatedEventHandler typedRemovedDelegate = (IsDraggingUpdatedEventHandler)Delegate.Remove(comparand, value);
                    current = System.Threading.Interlocked.CompareExchange(ref IsDraggingUpdatedEvent, typedRemovedDelegate, comparand);
                }
                while (!ReferenceEquals(current, comparand));
            }
        }

        public double HorizontalTolerance
        {
            get
            {
                return _HorizontalTolerance;
            }
            set
            {
                _HorizontalTolerance = value;
            }
        }

        public double VerticalTolenrance
        {
            get
            {
                return _VerticalTolenrance;
            }
            set
            {
                _VerticalTolenrance = value;
            }
        }

        public static readonly DependencyProperty IsEnabledProperty = global::System.Windows.DependencyProperty.Register("IsEnabled", typeof(bool), typeof(DragBehavior), new FrameworkPropertyMetadata(true));
        public bool IsEnabled
        {
            get
            {
                return Conversions.ToBoolean(GetValue(IsEnabledProperty));
            }
            set
            {
                SetValue(IsEnabledProperty, value);
            }
        }

        public static readonly DependencyProperty UseSourceVisualProperty = global::System.Windows.DependencyProperty.Register("UseSourceVisual", typeof(bool), typeof(DragBehavior), new FrameworkPropertyMetadata(true));
        public bool UseSourceVisual
        {
            get
            {
                return Conversions.ToBoolean(GetValue(UseSourceVisualProperty));
            }
            set
            {
                SetValue(UseSourceVisualProperty, value);
            }
        }

        public static readonly DependencyProperty SourceVisualProperty = global::System.Windows.DependencyProperty.Register("SourceVisual", typeof(FrameworkElement), typeof(DragBehavior), new FrameworkPropertyMetadata(null));
        public FrameworkElement SourceVisual
        {
            get
            {
                return (FrameworkElement)GetValue(SourceVisualProperty);
            }
            set
            {
                SetValue(SourceVisualProperty, value);
            }
        }

        public static readonly DependencyProperty EffectsProperty = global::System.Windows.DependencyProperty.Register("Effects", typeof(DragDropEffects), typeof(DragBehavior), new FrameworkPropertyMetadata(DragDropEffects.Move));
        public DragDropEffects Effects
        {
            get
            {
                return (DragDropEffects)GetValue(EffectsProperty);
            }
            set
            {
                SetValue(EffectsProperty, value);
            }
        }

        public static readonly DependencyProperty PositionProperty = global::System.Windows.DependencyProperty.Register("Position", typeof(DragPosition), typeof(DragBehavior), new FrameworkPropertyMetadata(DragPosition.Cursor));
        public DragPosition Position
        {
            get
            {
                return (DragPosition)GetValue(PositionProperty);
            }
            set
            {
                SetValue(PositionProperty, value);
            }
        }

        public static readonly DependencyProperty CursorProperty = global::System.Windows.DependencyProperty.Register("Cursor", typeof(Cursor), typeof(DragBehavior), new FrameworkPropertyMetadata(null));
        public Cursor Cursor
        {
            get
            {
                return (Cursor)GetValue(CursorProperty);
            }
            set
            {
                SetValue(CursorProperty, value);
            }
        }

        public static readonly DependencyProperty ContentProperty = ContentControl.ContentProperty.AddOwner(typeof(DragBehavior), new FrameworkPropertyMetadata(null));
        public object Content
        {
            get
            {
                return GetValue(ContentProperty);
            }
            set
            {
                SetValue(ContentProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        public static readonly DependencyProperty ContentTemplateProperty = ContentControl.ContentTemplateProperty.AddOwner(typeof(DragBehavior), new FrameworkPropertyMetadata(null));
        public DataTemplate ContentTemplate
        {
            get
            {
                return (DataTemplate)GetValue(ContentTemplateProperty);
            }
            set
            {
                SetValue(ContentTemplateProperty, value);
            }
        }

        public static readonly DependencyProperty ContentTemplateSelectorProperty = ContentControl.ContentTemplateSelectorProperty.AddOwner(typeof(DragBehavior), new FrameworkPropertyMetadata(null));
        public DataTemplateSelector ContentTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(ContentTemplateSelectorProperty);
            }
            set
            {
                SetValue(ContentTemplateSelectorProperty, value);
            }
        }

        public static readonly DependencyProperty ContentStringFormatProperty = ContentControl.ContentStringFormatProperty.AddOwner(typeof(DragBehavior), new FrameworkPropertyMetadata(null));
        public string ContentStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(ContentStringFormatProperty));
            }
            set
            {
                SetValue(ContentStringFormatProperty, value);
            }
        }

        public static readonly DependencyProperty SuppressMouseDownProperty = global::System.Windows.DependencyProperty.Register("SuppressMouseDown", typeof(bool), typeof(DragBehavior), new FrameworkPropertyMetadata(false));
        public bool SuppressMouseDown
        {
            get
            {
                return Conversions.ToBoolean(GetValue(SuppressMouseDownProperty));
            }
            set
            {
                SetValue(SuppressMouseDownProperty, value);
            }
        }

        /// <summary>
        /// This key must be created before _IsDraggingProperty below, whose initializer reads it.
        /// Static field initializers run in text order, so swapping the two lines would read a null
        /// key. Each change of the value calls OnIsDraggingUpdated.
        /// </summary>
        private static DependencyPropertyKey _IsDraggingPropertyKey = global::System.Windows.DependencyProperty.RegisterReadOnly("IsDragging", typeof(bool), typeof(DragBehavior), new FrameworkPropertyMetadata(RuntimeHelpers.GetObjectValue(false), (d, e) => ((DragBehavior)d).OnIsDraggingUpdated(Conversions.ToBoolean(e.NewValue))));
        private static DependencyProperty _IsDraggingProperty = IsDraggingPropertyKey.DependencyProperty;

        private static DependencyPropertyKey IsDraggingPropertyKey
        {
            get
            {
                return _IsDraggingPropertyKey;
            }
        }

        public static DependencyProperty IsDraggingProperty
        {
            get
            {
                return _IsDraggingProperty;
            }
        }

        public bool IsDragging {
            get
            {
				return (bool)GetValue(IsDraggingProperty);
			}
            private set
            {
                SetValue(IsDraggingPropertyKey, value);
            }
		}
        /// <summary>
        /// Copies the value onto the element through DragDropAction.SetIsDragging, then raises
        /// IsDraggingUpdated. The handler is read into a local first so that a remove on another
        /// thread between the null check and the call cannot leave null to invoke.
        /// </summary>
        private void OnIsDraggingUpdated(bool value)
        {
            if ((object)AssociatedObject is not null)
            {
                DragDropAction.SetIsDragging(AssociatedObject, value);
            }

            IsDraggingUpdatedEventHandler isDraggingUpdatedEventHandler = IsDraggingUpdatedEvent;
            if (isDraggingUpdatedEventHandler is not null)
            {
                isDraggingUpdatedEventHandler(this, EventArgs.Empty);
            }
        }

        protected override void OnAttached()
        {
            base.OnAttached();

            AssociatedObject.PreviewMouseLeftButtonDown += AssociatedObject_PreviewMouseLeftButtonDown;
            AssociatedObject.PreviewMouseMove += AssociatedObject_PreviewMouseMove;
            AssociatedObject.PreviewMouseLeftButtonUp += AssociatedObject_PreviewMouseLeftButtonUp;
        }

        protected override void OnDetaching()
        {
			base.OnDetaching();

            AssociatedObject.PreviewMouseLeftButtonDown -= AssociatedObject_PreviewMouseLeftButtonDown;
            AssociatedObject.PreviewMouseMove -= AssociatedObject_PreviewMouseMove;
            AssociatedObject.PreviewMouseLeftButtonUp -= AssociatedObject_PreviewMouseLeftButtonUp;

            _Transform = default;
		}

        private void AssociatedObject_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Only a single click arms a drag. Each button-up clears the start point through
            // EndDrag, so the second press of a double click leaves nothing armed.
            if (e.ClickCount == 1)
            {
                var source = PresentationSource.FromVisual(AssociatedObject);
                // Without a presentation source or composition target, for example when the
                // element is not shown in a window, the start point stays null. IsDragGesture then
                // stays false and no drag can start.
                if (source?.CompositionTarget != null)
                {
                    _Transform = source.CompositionTarget.TransformFromDevice;
                    _InitialMousePosition = DragWindow.GetMouseScreenPosition(_Transform);
                }
                else
                {
                    _Transform = Matrix.Identity;
                    _InitialMousePosition = null;
                }

                _InitialObjectPosition = e.GetPosition(AssociatedObject);

                // Marking the preview event handled keeps the element's normal mouse-down handlers
                // from running, unless they were registered to see handled events.
                if (SuppressMouseDown)
                {
                    e.Handled = true;
                }
            }
        }

        private void AssociatedObject_PreviewMouseMove(object sender, MouseEventArgs e)
        {
            var currentPosition = DragWindow.GetMouseScreenPosition(_Transform);

            // The button was released where the element did not see it, so the start point is
            // stale and a drag needs a new mouse-down.
            if (e.LeftButton != MouseButtonState.Pressed)
            {
                _InitialMousePosition = null;
            }

            // IsEnabled is checked only here, so turning it off does not stop a drag that is
            // already running.
            if (IsEnabled && e.LeftButton == MouseButtonState.Pressed && IsDragGesture(currentPosition))
            {
                e.Handled = true;

                StartDrag(currentPosition);
            }
        }

        /// <summary>
        /// DoDragDrop raises this repeatedly while the drag runs. It only moves the window and
        /// leaves e.Action untouched, so the default continue, drop and cancel rules apply.
        /// </summary>
        private void AssociatedObject_QueryContinueDrag(object sender, QueryContinueDragEventArgs e)
        {
            var currentPosition = DragWindow.GetMouseScreenPosition(_Transform);

            UpdateDragPosition(currentPosition);
        }

        /// <summary>
        /// Also runs after a plain click without any drag, clearing the start point so that a later
        /// move with the button down cannot start a drag from a stale press.
        /// </summary>
        private void AssociatedObject_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            EndDrag();
        }

        private void StartDrag(Point currentMousePosition)
        {
            // DoDragDrop blocks until the drop or cancel, so everything after it runs once the
            // drag is over. This guard keeps a second drag from starting while one is running.
            if (!IsDragging)
            {
                try
                {
                    _DragWindow = CreateDragWindow();
                    IsDragging = true;
                    // The window is positioned before Show so that it first appears at the cursor.
                    UpdateDragPosition(currentMousePosition);
                    _DragWindow.Show();

                    AssociatedObject.QueryContinueDrag += AssociatedObject_QueryContinueDrag;
                    AssociatedObject.GiveFeedback += AssociatedObject_GiveFeedback;

                    // The format key is the DragBehavior type; DragSourceBehavior checks for the
                    // same key to read Content back on the receiving element.
                    var data = new DataObject(typeof(DragBehavior), Content);

                    DragDrop.DoDragDrop(AssociatedObject, data, Effects);

                    AssociatedObject.QueryContinueDrag -= AssociatedObject_QueryContinueDrag;
                    AssociatedObject.GiveFeedback -= AssociatedObject_GiveFeedback;

                    EndDrag();
                }
                finally
                {
                    // Runs even if a step above throws, so IsDragging and its listeners are not
                    // left at true.
                    IsDragging = false;
                }
            }
        }

        private void AssociatedObject_GiveFeedback(object sender, GiveFeedbackEventArgs e)
        {
            // With no Cursor set, or while the target refuses the drop, WPF's default drag cursors
            // stay. Handling the event keeps WPF from replacing the custom cursor.
            if ((object)Cursor != null && e.Effects != DragDropEffects.None)
            {
                Mouse.SetCursor(Cursor);

                e.Handled = true;
            }
        }

        private void UpdateDragPosition(Point currentMousePosition)
        {
            // In AssociatedObject mode the grab offset is subtracted from the cursor. Example:
            // pressed at (10, 5) inside the element with the cursor now at (300, 200), the window
            // is given (290, 195); in Cursor mode it is given (300, 200).
            if (Position == DragPosition.AssociatedObject)
            {
                currentMousePosition.X -= _InitialObjectPosition.X;
                currentMousePosition.Y -= _InitialObjectPosition.Y;
            }

            _DragWindow?.UpdatePosition(currentMousePosition);
        }

        private void EndDrag()
        {
            // May run both after DoDragDrop returns and on mouse up. A second call finds the
            // window already null and only resets the fields.
            _InitialMousePosition = null;
            _InitialObjectPosition = default;
            _Transform = default;

            if (_DragWindow != null)
            {
                _DragWindow.Close();
                _DragWindow = null;
            }
        }

        private DragWindow CreateDragWindow()
        {
            var window = new DragWindow() {
                Content = Content,
                ContentTemplate = ContentTemplate,
                ContentTemplateSelector = ContentTemplateSelector,
                ContentStringFormat = ContentStringFormat
            };

            // UseSourceVisual defaults to true, so by default any ContentTemplate set on the
            // behavior is replaced. The replacement is a template that VisualHelper builds from
            // SourceVisual, or from the element itself when SourceVisual is null.
            if (UseSourceVisual)
            {
                FrameworkElement frameworkElement = SourceVisual;
                if (frameworkElement == null)
                {
                    frameworkElement = AssociatedObject;
                }

                FrameworkElement visual = frameworkElement;
                window.ContentTemplate = VisualHelper.CreateSourceDataTemplate(visual);
            }

            return window;
        }

        private bool IsDragGesture(Point currentPosition)
        {
            // A drag starts once the cursor has moved strictly more than the tolerance on either
            // axis from the press point. Example: with tolerance 4 on both axes and a press at
            // (100, 100), (104, 102) does not start a drag, but (103, 105) does.
            return _InitialMousePosition.HasValue && (Math.Abs(currentPosition.X - _InitialMousePosition.Value.X) > HorizontalTolerance || Math.Abs(currentPosition.Y - _InitialMousePosition.Value.Y) > VerticalTolenrance);
        }
    }
}
