/*
 * Lets an element accept drops by asking the trigger's actions. On drag-over, any action
 * implementing ICanDrop may accept the data, and the answer is cached until a leave or drop clears
 * it. On drop, the pointer position and an insertion index are published through bindable
 * properties, then the actions run with the dropped data. Nested triggers coordinate through the
 * DropScopeUpdated routed event: each raises Enter when a drag enters its element and Leave when
 * the drag really leaves. An enclosing trigger that hears an accepting Enter from another element
 * stands aside for drag-over and drop.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Interactivity;
using ixdeMex.Framework.WPF.Controls.Helpers;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class DropTrigger : TriggerBase<FrameworkElement>
    {
        #region Fields

        /// <summary>
        /// True while DragEnter or DragOver has been seen since the last DragLeave. The deferred
        /// leave check reads it to tell a real leave from a passing one.
        /// </summary>
        private bool _DragInProgress;
        /// <summary>
        /// Set when a different element announces through DropScopeUpdated that it entered and
        /// accepts the data. While set, this trigger neither handles DragOver nor runs its actions
        /// on drop.
        /// </summary>
        private bool _IsInChildScope;
        /// <summary>
        /// Cached acceptance answer for the current drag. Null means the actions have not been
        /// asked yet. ClearDrop resets it so the next drag asks again.
        /// </summary>
        private bool? _CanDrop;

        #endregion

        #region Properties

        #region IsEnabled

        /// <summary>
        /// Gets or sets whether the drop is currently enabled.
        /// </summary>
        public bool IsEnabled
        {
            get { return Conversions.ToBoolean(GetValue(IsEnabledProperty)); }
            // Setting this runs the registered change callback, which copies the value to
            // AllowDrop on the attached element. Before attaching, that copy waits for OnAttached.
            set { SetValue(IsEnabledProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="IsEnabled"/> property.
        /// </summary>
        public static readonly DependencyProperty IsEnabledProperty =
            DependencyProperty.Register("IsEnabled", typeof(bool), typeof(DropTrigger), new PropertyMetadata(true, (d, e) => ((DropTrigger)d).UpdateAllowDrop()));

        #endregion

        #region Position

        /// <summary>
        /// Gets or sets the current dragover position.
        /// </summary>
        /// <value>The current position.</value>
        public Point Position
        {
            // Registered to bind two-way by default, so a binding on Position writes the drop
            // point back to its source. The point is set just before the actions run, and
            // ClearDrop puts it back to (0,0).
            get { return (Point)GetValue(PositionProperty); }
            set { SetValue(PositionProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="Position"/> property.
        /// </summary>
        public static readonly DependencyProperty PositionProperty =
            DependencyProperty.Register("Position", typeof(Point), typeof(DropTrigger), new FrameworkPropertyMetadata(new Point(), FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        #endregion

        #region PositionTarget

        /// <summary>
        /// Gets or sets the <see cref="FrameworkElement"/> which will be used to determine the <see cref="Position"/> of the element when dropped. 
        /// </summary>
        /// <value>The position target.</value>
        public FrameworkElement PositionTarget
        {
            get { return (FrameworkElement)GetValue(PositionTargetProperty); }
            set { SetValue(PositionTargetProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="PositionTarget"/> property.
        /// </summary>
        public static readonly DependencyProperty PositionTargetProperty =
            DependencyProperty.Register("PositionTarget", typeof(FrameworkElement), typeof(DropTrigger), new PropertyMetadata(null));

        #endregion

        #region Index

        /// <summary>
        /// Gets or sets the drop index.  This is currently supported for Text and Item Controls.
        /// </summary>
        /// <value>The index.</value>
        public int Index
        {
            // Two-way by default like Position. It is set just before the actions run on drop and
            // reset to 0 afterward. It stays 0 for elements that are neither a RichTextBox nor an
            // ItemsControl.
            get { return (int)GetValue(IndexProperty); }
            set { SetValue(IndexProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="Index"/> property.
        /// </summary>
        public static readonly DependencyProperty IndexProperty =
            DependencyProperty.Register("Index", typeof(int), typeof(DropTrigger), new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        #endregion

        #endregion

        #region Attached Properties

        #region CanDrop

        /// <summary>
        /// Gets whether the dependency object can currently be dropped.
        /// </summary>
        /// <param name="d">The dependency object.</param>
        public static bool GetCanDrop(DependencyObject d)
        {
            // Read from the element the trigger is on. It is true only after a DragOver found the
            // data acceptable, and false again after a leave or drop.
            return (bool)d.GetValue(CanDropProperty);
        }

        /// <summary>
        /// Sets whether the dependency object can currently be dropped.
        /// </summary>
        /// <param name="d">The element.</param>
        /// <param name="value">if set to <c>true</c> then it can be dropped.</param>
        public static void SetCanDrop(DependencyObject d, bool value)
        {
            d.SetValue(CanDropProperty, value);
        }

        /// <summary>
        /// Identifies the CanDrop attached dependency property.
        /// </summary>
        public static readonly DependencyProperty CanDropProperty =
            DependencyProperty.RegisterAttached("CanDrop", typeof(bool), typeof(DropTrigger), new PropertyMetadata(false));

        #endregion

        #endregion

        #region Ctor

        /// <summary>
        /// Initializes a new instance of the <see cref="DropTrigger"/> class.
        /// </summary>
        public DropTrigger()
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Called after the trigger is attached to an AssociatedObject.
        /// </summary>
        protected override void OnAttached()
        {
            base.OnAttached();
            // The element starts out marked as not accepting until a DragOver decides otherwise.
            SetCanDrop(AssociatedObject, false);

            // DropScopeUpdated is handled on the element itself, so announcements raised by
            // triggers on other elements that reach it arrive at OnDropScopeUpdated. This
            // trigger's own announcements are filtered out there.
            AssociatedObject.AddHandler(DragDropAction.DropScopeUpdatedEvent, new DropScopeUpdatedRoutedEventHandler(OnDropScopeUpdated));
            AssociatedObject.PreviewDragEnter += new DragEventHandler(AssociatedObject_PreviewDragEnter);
            AssociatedObject.PreviewDragOver += new DragEventHandler(AssociatedObject_PreviewDragOver);
            AssociatedObject.PreviewDragLeave += new DragEventHandler(AssociatedObject_PreviewDragLeave);
            AssociatedObject.PreviewDrop += new DragEventHandler(AssociatedObject_PreviewDrop);

            // AssociatedObject only exists from here on, so an IsEnabled value set earlier is
            // applied to AllowDrop now.
            UpdateAllowDrop();
        }

        /// <summary>
        /// Called when the trigger is being detached from its AssociatedObject, but before it has actually occurred.
        /// </summary>
        protected override void OnDetaching()
        {
            base.OnDetaching();
            // Removing with new delegate instances works because delegates to the same method on
            // the same instance compare equal. AssociatedObject is still set during OnDetaching.
            AssociatedObject.RemoveHandler(DragDropAction.DropScopeUpdatedEvent, new DropScopeUpdatedRoutedEventHandler(OnDropScopeUpdated));
            AssociatedObject.PreviewDragEnter -= new DragEventHandler(AssociatedObject_PreviewDragEnter);
            AssociatedObject.PreviewDragOver -= new DragEventHandler(AssociatedObject_PreviewDragOver);
            AssociatedObject.PreviewDragLeave -= new DragEventHandler(AssociatedObject_PreviewDragLeave);
            AssociatedObject.PreviewDrop -= new DragEventHandler(AssociatedObject_PreviewDrop);
        }

        private void OnDropScopeUpdated(object sender, DropScopeUpdatedRoutedEventArgs e)
        {
            // Ignores the Enter and Leave this trigger raises itself, whose source is its own
            // element.
            if (e.OriginalSource != AssociatedObject)
            {
                // Only an accepting Enter from another element makes this trigger stand aside; a
                // refusing Enter or any Leave gives control back. For example, an inner list whose
                // actions accept the data raises Enter with CanDrop true, so the enclosing trigger
                // skips its DragOver handling and its drop.
                if ((e.Action == DropScopeUpdatedAction.Enter) && (e.CanDrop))
                {
                    _IsInChildScope = true;
                }
                else
                {
                    _IsInChildScope = false;
                }
            }

        }

        private void AssociatedObject_PreviewDragEnter(object sender, DragEventArgs e)
        {
            _DragInProgress = true;
            // Preview events tunnel from the outer element inward. This trigger therefore clears
            // the flag before an inner trigger's PreviewDragEnter raises its Enter and sets the
            // flag again.
            _IsInChildScope = false;
            // The announcement carries whether this trigger accepts the data, which fills the
            // cache on the first ask.
            DropScopeUpdatedRoutedEventArgs newArg = new DropScopeUpdatedRoutedEventArgs(DragDropAction.DropScopeUpdatedEvent, DropScopeUpdatedAction.Enter, CanDrop(e.Data));
            AssociatedObject.RaiseEvent(newArg);
        }

        private void AssociatedObject_PreviewDragOver(object sender, DragEventArgs e)
        {
            // While an inner trigger owns the drag, this handler does nothing and leaves the
            // effects and the CanDrop flag to that trigger.
            if (!_IsInChildScope)
            {
                // Re-set on every DragOver so a queued leave check sees the drag is still over the
                // element.
                _DragInProgress = true;
                bool canDrop = CanDrop(e.Data);
                // Refusing sets Effects to None, which shows the no-drop cursor.
                if (!canDrop)
                    e.Effects = DragDropEffects.None;
                SetCanDrop(AssociatedObject, canDrop);

                // Accepting marks the event handled, so later handlers on the route that skip
                // handled events do not override the effects.
                if (canDrop)
                    e.Handled = true;
            }
        }

        private void AssociatedObject_PreviewDragLeave(object sender, DragEventArgs e)
        {
            _DragInProgress = false;
            // The leave is checked only after queued dispatcher work has run. If a DragEnter or
            // DragOver has set _DragInProgress back to true by then, as when the pointer crosses
            // between parts of the same element, the leave is ignored.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                if (!_DragInProgress)
                    OnDragLeave(sender, e);
            }));
        }

        private void OnDragLeave(object sender, DragEventArgs e)
        {
            ClearDrop();
            // Announces Leave with CanDrop false, which makes any enclosing trigger that hears it
            // resume handling the drag.
            AssociatedObject.RaiseEvent(new DropScopeUpdatedRoutedEventArgs(DragDropAction.DropScopeUpdatedEvent, DropScopeUpdatedAction.Leave, false));
        }

        private void AssociatedObject_PreviewDrop(object sender, DragEventArgs e)
        {
            if (!_IsInChildScope)
            {
                // Position and Index are written before the actions run, so actions or bindings
                // reading them see the drop point. The actions then receive the dropped data as
                // their parameter.
                Position = GetPosition(e);
                Index = GetIndex(sender, e);
                InvokeActions(e.Data);
                ClearDrop();
            }
        }

        /// <summary>
        /// Resets the cache, Index, Position and the CanDrop flag so the next drag starts fresh.
        /// </summary>
        private void ClearDrop()
        {
            _CanDrop = null;
            Index = 0;
            Position = new Point();
            SetCanDrop(AssociatedObject, false);
        }

        private void UpdateAllowDrop()
        {
            // Null before attaching, as when IsEnabled is set first; OnAttached then applies the
            // value.
            if (AssociatedObject != null)
            {
                AssociatedObject.AllowDrop = IsEnabled;
            }
        }

        private bool CanDrop(System.Windows.IDataObject data)
        {
            if (!_CanDrop.HasValue)
            {
                // Actions not implementing ICanDrop are skipped, so with none of them the answer
                // is false. Any stops at the first action that accepts. The result is kept until
                // ClearDrop, so data seen later in the same drag is not asked about again.
                _CanDrop = Actions.
                    OfType<ICanDrop>().
                    Any(x => x.CanDrop(data));
            }

            return _CanDrop.Value;
        }

        private Point GetPosition(DragEventArgs e)
        {
            // Position is measured against PositionTarget when it is set, otherwise against the
            // element the trigger is on.
            FrameworkElement element = (PositionTarget == null) ? AssociatedObject : PositionTarget;
            Point position = e.GetPosition(element);
            // An element implementing IDropPosition gets to translate the raw point before it is
            // published.
            if (element is IDropPosition)
                position = ((IDropPosition)element).GetPosition(position);

            return position;
        }

        private int GetIndex(object target, DragEventArgs e)
        {
            // The sender is the element the handler is attached to, so this branches on the type
            // of the trigger's own element.
            if (target is RichTextBox)
            {
                RichTextBox textBox = (RichTextBox)target;

                TextPointer insertPosition = textBox.Document.ContentStart;
                TextPointer endPointer = textBox.CaretPosition;
                TextRange range = new TextRange(insertPosition, endPointer);
                // The index is the number of characters from the document start to the caret. With
                // the caret just after "Hello" at the start of the document, it is 5.
                return range.Text.Length;
            }
            else if (target is ItemsControl)
            {
                // For items controls, the helper maps the drop point to an item index.
                return ItemsControlHelper.GetItemIndexFromPosition((ItemsControl)target, e);
            }

            return 0;
        }

        #endregion

    }
}
