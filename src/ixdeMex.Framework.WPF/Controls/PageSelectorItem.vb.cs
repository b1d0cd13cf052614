/*
 * Provides a PageSelector list entry that can switch into an editing state. Editing starts from a
 * double click when CanUserEdit is true, or through EditCommand, whose CanExecute handler allows
 * it only when the user can edit and no edit is in progress. Only this class can write IsEditing,
 * through its private key. The owning selector is handed in through PrepareContainer and dropped
 * through ClearContainer.
 */
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace ixdeMex.Framework.WPF.Controls
{
    public class PageSelectorItem : ListBoxItem
    {
        /// <summary>
        /// Owning selector, set by PrepareContainer and cleared by ClearContainer; null while the
        /// item is not prepared.
        /// </summary>
        private PageSelector _Parent;
        public static readonly RoutedCommand EditCommand = new RoutedCommand("Edit", typeof(PageSelectorItem));
        public static readonly DependencyProperty CanUserEditProperty;
        public static readonly DependencyProperty EditTemplateProperty;
        /// <summary>
        /// Kept private so only this class can write IsEditing; IsEditingProperty is the public
        /// read-only identifier taken from it.
        /// </summary>
        private static readonly DependencyPropertyKey IsEditingPropertyKey;
        public static readonly DependencyProperty IsEditingProperty;

        public PageSelectorItem() : base()
        {
        }
        static PageSelectorItem()
        {
            CanUserEditProperty = DependencyProperty.Register("CanUserEdit", typeof(bool), typeof(PageSelectorItem), new FrameworkPropertyMetadata(false));
            EditTemplateProperty = DependencyProperty.Register("EditTemplate", typeof(DataTemplate), typeof(PageSelectorItem), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
            IsEditingPropertyKey = DependencyProperty.RegisterReadOnly("IsEditing", typeof(bool), typeof(PageSelectorItem), new FrameworkPropertyMetadata());
            IsEditingProperty = IsEditingPropertyKey.DependencyProperty;
            // Makes the item look up a default style keyed by the PageSelectorItem type rather
            // than ListBoxItem's.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(PageSelectorItem), new FrameworkPropertyMetadata(typeof(PageSelectorItem)));
            // Class binding that routes EditCommand on any PageSelectorItem to the static
            // handlers, which forward to the overridable instance methods.
            CommandManager.RegisterClassCommandBinding(typeof(PageSelectorItem), new CommandBinding(EditCommand, OnExecutedEdit, OnCanExecuteEdit));
        }

        public bool CanUserEdit
        {
            get
            {
                return Conversions.ToBoolean(GetValue(CanUserEditProperty));
            }
            set
            {
                SetValue(CanUserEditProperty, value);
            }
        }

        public DataTemplate EditTemplate
        {
            get
            {
                return (DataTemplate)GetValue(EditTemplateProperty);
            }
            set
            {
                SetValue(EditTemplateProperty, value);
            }
        }

        public bool IsEditing
        {
            get
            {
                return Conversions.ToBoolean(GetValue(IsEditingProperty));
            }
            private set
            {
                SetValue(IsEditingPropertyKey, value);
            }
        }

        protected override void OnMouseDoubleClick(MouseButtonEventArgs e)
        {
            if (CanUserEdit)
            {
                // Only ever sets IsEditing to true; the base handler runs either way.
                IsEditing = true;
            }
            base.OnMouseDoubleClick(e);
        }

        public void PrepareContainer(PageSelector parent)
        {
            _Parent = parent;
            // Compares by reference, since both sides are typed as object. On a match,
            // SetCurrentValue selects the item without replacing a binding or local value on
            // IsSelected.
            if (parent.SelectedItem == DataContext)
            {
                SetCurrentValue(IsSelectedProperty, true);
            }
        }

        public void ClearContainer(PageSelector parent)
        {
            _Parent = null;
        }
        private static void OnCanExecuteEdit(object sender, CanExecuteRoutedEventArgs e)
        {
            ((PageSelectorItem)sender).OnCanExecuteEdit(e);
        }

        protected virtual void OnCanExecuteEdit(CanExecuteRoutedEventArgs e)
        {
            // Disables the command while already editing, so a second Edit is refused until
            // IsEditing changes.
            e.CanExecute = CanUserEdit && !IsEditing;
        }

        private static void OnExecutedEdit(object sender, ExecutedRoutedEventArgs e)
        {
            ((PageSelectorItem)sender).OnExecutedEdit(e);
        }

        protected virtual void OnExecutedEdit(ExecutedRoutedEventArgs e)
        {
            IsEditing = true;
        }
    }
}
