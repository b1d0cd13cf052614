/*
 * A list item that carries a bindable IsNew flag and turns Delete or Backspace on a selected item
 * into the routed Remove command, passing its data as the parameter. TokenPresenter generates
 * these containers and binds IsNew to the item's data through NewMemberPath. Something above the
 * item has to handle RemoveCommand for the key press to remove anything.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// ListBoxItem wrapper that supports a IsNew property
    /// </summary>

    public class TokenFieldItem
        : ListBoxItem
    {

        #region Commands

        /// <summary>
        /// The command is raised with the item itself as target, so it routes from the item up to
        /// whatever CommandBinding above it handles it. The parameter is the item's DataContext,
        /// not the container.
        /// </summary>
        public static readonly RoutedCommand RemoveCommand = new RoutedCommand("Remove", typeof(TokenFieldItem));

        #endregion

        #region Dependency properties

        /// <summary>
        /// Defaults to false. TokenPresenter binds it when its NewMemberPath is not empty.
        /// </summary>
        public static readonly DependencyProperty IsNewProperty = DependencyProperty.Register("IsNew",
            typeof(bool),
            typeof(TokenFieldItem),
            new FrameworkPropertyMetadata(false));
        #endregion

        #region I-structors

        public TokenFieldItem()
        {
        }

        static TokenFieldItem()
        {
           // Points default style lookup at this type, so a style keyed on TokenFieldItem applies
           // instead of the ListBoxItem one.
           DefaultStyleKeyProperty.OverrideMetadata(typeof(TokenFieldItem), new FrameworkPropertyMetadata(typeof(TokenFieldItem)));
        }

        #endregion

        #region Public properties

        public bool IsNew
        {
            get
            {
                return Conversions.ToBoolean(GetValue(IsNewProperty));
            }
            set
            {
                SetValue(IsNewProperty, value);
            }
        }
        #endregion

        #region Events

        /// <summary>
        /// Handles key-based command firing (eg. DEL)
        /// </summary>

        protected override void OnKeyUp(System.Windows.Input.KeyEventArgs e)
        {
            // Unselected items ignore the keys, so a key-up reaching an item that is not selected
            // leaves it in place.
            if (IsSelected == true)
            {
                if (e.Key == Key.Delete || e.Key == Key.Back)
                {
                    RemoveItem();
                    // Marking the event handled after raising the command stops it from bubbling
                    // on to the parent list; base.OnKeyUp still runs below.
                    e.Handled = true;
                }
            }
            base.OnKeyUp(e);
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Raise the Remove command
        /// </summary>

        private void RemoveItem()
        {
            // If no binding on the route handles the command, Execute does nothing and the item
            // stays.
            RemoveCommand.Execute(DataContext, this);
        }

        #endregion

    }
}
