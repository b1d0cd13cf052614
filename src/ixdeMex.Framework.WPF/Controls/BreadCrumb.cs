/*
 * An items control that shows its items as a row of BreadCrumbItem buttons, with bindable
 * BackCommand and ForwardCommand and the ShowBack and ShowForward flags. All four are WPF
 * dependency properties registered once in the static constructor, so they can be bound and
 * styled. The default style key points at this type, so its look comes from a style keyed to
 * BreadCrumb. Items that are already BreadCrumbItem are shown directly; any other item gets a new
 * BreadCrumbItem as its container.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class BreadCrumb : ItemsControl
    {
        public static readonly DependencyProperty BackCommandProperty;
        public static readonly DependencyProperty ForwardCommandProperty;
        public static readonly DependencyProperty ShowBackProperty;
        public static readonly DependencyProperty ShowForwardProperty;
        public bool ShowBack
        {
            get
            {
                // GetValue returns an object, converted here to bool; when no value was set, the
                // registered default false is returned.
                return Conversions.ToBoolean(GetValue(ShowBackProperty));
            }

            set
            {
                this.SetValue(ShowBackProperty, value);
            }
        }

        public bool ShowForward
        {
            get
            {
                return Conversions.ToBoolean(GetValue(ShowForwardProperty));
            }

            set
            {
                this.SetValue(ShowForwardProperty, value);
            }
        }

        public BreadCrumb()
        {
        }

        /// <summary>
        /// Runs once before the first instance is created, so every property field is registered
        /// before any getter or setter can use it.
        /// </summary>
        static BreadCrumb()
        {
            // A null default means the button has no command until one is set or bound.
            BreadCrumb.BackCommandProperty = DependencyProperty.Register("BackCommand", typeof(ICommand), typeof(BreadCrumb), new FrameworkPropertyMetadata((object)null));
            BreadCrumb.ForwardCommandProperty = DependencyProperty.Register("ForwardCommand", typeof(ICommand), typeof(BreadCrumb), new FrameworkPropertyMetadata((object)null));
            #region Dependency Properties

            ShowBackProperty =
                DependencyProperty.Register("ShowBack", typeof(bool), typeof(BreadCrumb), new FrameworkPropertyMetadata(false));
            ShowForwardProperty =
                DependencyProperty.Register("ShowForward", typeof(bool), typeof(BreadCrumb), new FrameworkPropertyMetadata(false));

            #endregion
            // Without this override WPF would look up ItemsControl's style and the control would
            // render as a plain item list.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(BreadCrumb), (PropertyMetadata)new FrameworkPropertyMetadata((object)typeof(BreadCrumb)));
        }

        [Localizability(LocalizationCategory.NeverLocalize)]
        [Category("Action")]
        [Bindable(true)]
        public ICommand BackCommand
        {
            get
            {
                return (ICommand)this.GetValue(BreadCrumb.BackCommandProperty);
            }
            set
            {
                this.SetValue(BreadCrumb.BackCommandProperty, (object)value);
            }
        }
        [Bindable(true)]
        [Category("Action")]
        [Localizability(LocalizationCategory.NeverLocalize)]
        public ICommand ForwardCommand
        {
            get
            {
                return (ICommand)this.GetValue(ForwardCommandProperty);
            }
            set
            {
                this.SetValue(ForwardCommandProperty, (object)value);
            }
        }
        protected override DependencyObject GetContainerForItemOverride()
        {
            // Called for each item that IsItemItsOwnContainerOverride rejects, so each such item
            // is wrapped in its own button.
            return (DependencyObject)new BreadCrumbItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            // A BreadCrumbItem placed directly in Items is used as its own container instead of
            // being wrapped.
            return item is BreadCrumbItem;
        }
    }
}
