/*
 * Makes a CheckBox act as a select-all control for a ListBox. Checking the box selects every item,
 * unchecking it clears the selection, and each selection change in the list sets the box to
 * checked, unchecked or indeterminate. The ListBox property callback moves the SelectionChanged
 * subscription from the old list to the new one, while OnAttached hooks the CheckBox's own check
 * events. The shared flag _IgnoreCheckChangeEvents is raised around each change the behavior makes
 * itself, so the events that change raises are not fed back into the other control.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class CheckBoxSelectAllListBoxBehavior : Behavior<CheckBox>
    {
        public static readonly DependencyProperty ListBoxProperty =
            DependencyProperty.Register("ListBox", typeof(ListBox), typeof(CheckBoxSelectAllListBoxBehavior),
                new PropertyMetadata(null, (d, e) => ((CheckBoxSelectAllListBoxBehavior)d).OnListBoxChanged((ListBox)e.OldValue, (ListBox)e.NewValue)));

        /// <summary>
        /// True while this behavior is changing the selection or the check state. Without it,
        /// SelectAll would raise SelectionChanged, which would set IsChecked, which would raise
        /// Checked again.
        /// </summary>
        private bool _IgnoreCheckChangeEvents;

        public ListBox ListBox
        {
            get { return (ListBox)GetValue(ListBoxProperty); }
            set { SetValue(ListBoxProperty, value); }
        }

        private void OnListBoxChanged(ListBox oldValue, ListBox newValue)
        {
            if (oldValue != null)
            {
                oldValue.SelectionChanged -= OnListBoxSelectionChanged;
            }

            // The state is refreshed between unsubscribing and subscribing. When the new value is
            // null, neither count test can run and the box becomes indeterminate.
            UpdateCheckBoxState();

            if (newValue != null)
            {
                newValue.SelectionChanged += OnListBoxSelectionChanged;
            }
        }

        protected override void OnAttached()
        {
            base.OnAttached();

            AssociatedObject.Checked += OnAssociatedObjectChecked;
            AssociatedObject.Unchecked += OnAssociatedObjectUnchecked;
            AssociatedObject.Indeterminate += OnAssociatedObjectIndeterminate;
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();

            AssociatedObject.Checked -= OnAssociatedObjectChecked;
            AssociatedObject.Unchecked -= OnAssociatedObjectUnchecked;
            AssociatedObject.Indeterminate -= OnAssociatedObjectIndeterminate;
        }

        private void OnAssociatedObjectChecked(object sender, RoutedEventArgs e)
        {
            if (!_IgnoreCheckChangeEvents)
            {
                _IgnoreCheckChangeEvents = true;
                ListBox?.SelectAll();
                _IgnoreCheckChangeEvents = false;
            }
        }

        private void OnAssociatedObjectUnchecked(object sender, RoutedEventArgs e)
        {
            if (!_IgnoreCheckChangeEvents)
            {
                _IgnoreCheckChangeEvents = true;
                ListBox?.UnselectAll();
                _IgnoreCheckChangeEvents = false;
            }
        }

        private void OnAssociatedObjectIndeterminate(object sender, RoutedEventArgs e)
        {
            if (!_IgnoreCheckChangeEvents)
            {
                // Indeterminate is only meant to show a partial selection. If the user cycles a
                // three-state box into it, it is forced to false, which raises Unchecked and so
                // clears the selection.
                AssociatedObject.IsChecked = false;
            }
        }

        private void OnListBoxSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            UpdateCheckBoxState();
        }

        private void UpdateCheckBoxState()
        {
            if (!_IgnoreCheckChangeEvents)
            {
                bool? isChecked = null;

                // With 5 items, 5 selected gives true, 0 selected gives false and 2 selected
                // leaves null. An empty list matches 0 == 0 in the first test and counts as
                // checked.
                if ((ListBox != null) && (ListBox.SelectedItems.Count == ListBox.Items.Count)) isChecked = true;
                else if ((ListBox != null) && (ListBox.SelectedItems.Count == 0)) isChecked = false;

                if (AssociatedObject != null)
                {
                    // The flag stops the Checked or Unchecked event raised by this assignment from
                    // calling SelectAll or UnselectAll on the list.
                    _IgnoreCheckChangeEvents = true;
                    AssociatedObject.IsChecked = isChecked;
                    _IgnoreCheckChangeEvents = false;
                }
            }
        }
    }
}
