/*
 * A list box whose items come from a CompositeCollection it builds itself. The
 * CompositeItemsSource collection sits in a container at index 0, and the Footer object is
 * appended after it, so the footer shows as the last entry. Generated containers are
 * TokenFieldItems whose IsNew is bound to the data member named by NewMemberPath. Setting either
 * CompositeItemsSource or Footer installs the composite as ItemsSource the first time, so
 * assigning ItemsSource elsewhere would detach both.
 */
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Microsoft.VisualBasic.CompilerServices;


namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Provides an expandable ListBox data store
    /// </summary>
    /// <seealso cref="TokenFieldItem"/>

    public class TokenPresenter
        : ListBox
    {

        #region Private fields

        /// <summary>
        /// Created lazily by EnsureCompositeCollection and kept from then on. Index 0 is reserved
        /// for the CompositeItemsSource container whenever one is set.
        /// </summary>
        private CompositeCollection _CompositeCollection;

        #endregion


        #region Dependency properties

        /// <summary>
        /// A path change refreshes the items so the containers are prepared again and bind IsNew to
        /// the new path.
        /// </summary>
        public static readonly DependencyProperty NewMemberPathProperty = DependencyProperty.Register("NewMemberPath",
            typeof(string),
            typeof(TokenPresenter),
            new FrameworkPropertyMetadata(default(string), (d, e) => ((TokenPresenter)d).OnNewMemberPathChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue))));

        public static readonly DependencyProperty CompositeItemsSourceProperty = DependencyProperty.Register("CompositeItemsSource",
            typeof(IEnumerable),
            typeof(TokenPresenter),
            new FrameworkPropertyMetadata(default(IEnumerable), (d, e) => ((TokenPresenter)d).OnCompositeItemsSourceChanged((IEnumerable)e.OldValue, (IEnumerable)e.NewValue)));

        public static readonly DependencyProperty FooterProperty = DependencyProperty.Register("Footer",
            typeof(object),
            typeof(TokenPresenter),
            new FrameworkPropertyMetadata(default(object), (d, e) => ((TokenPresenter)d).OnFooterChanged(e.OldValue, e.NewValue)));


        #endregion

        #region I-structors

        public TokenPresenter()
            : base()
        {
        }

        static TokenPresenter()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TokenPresenter), new FrameworkPropertyMetadata(typeof(TokenPresenter)));
        }

        #endregion

        #region Public properties

        public string NewMemberPath
        {
            get
            {
                return Conversions.ToString(GetValue(NewMemberPathProperty));
            }
            set
            {
                SetValue(NewMemberPathProperty, value);
            }
        }

        protected virtual void OnNewMemberPathChanged(string oldValue, string newValue)
        {
            Items.Refresh();
        }

        public IEnumerable CompositeItemsSource
        {
            get
            {
                return (IEnumerable)GetValue(CompositeItemsSourceProperty);
            }
            set
            {
                SetValue(CompositeItemsSourceProperty, value);
            }
        }

        protected virtual void OnCompositeItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            // RemoveAt(0) relies on the old source's container still being at index 0. It is
            // removed before the new one is inserted at the same place. Example: with footer F set
            // first, the composite is [F]; setting S gives [S, F]; changing to T removes index 0,
            // giving [F], then inserts, giving [T, F].
            EnsureCompositeCollection();
            if (oldValue != null)
            {
                _CompositeCollection.RemoveAt(0);
            }
            if (newValue != null)
            {
                CollectionContainer collectionContainer = new CollectionContainer();
                collectionContainer.Collection = newValue;
                _CompositeCollection.Insert(0, collectionContainer);
            }
        }

        public object Footer
        {
            get
            {
                return GetValue(FooterProperty);
            }
            set
            {
                SetValue(FooterProperty, value);
            }
        }
        /// <summary>
        /// The old footer is removed by value, and the new one is appended at the end, so it stays
        /// after the source container.
        /// </summary>
        protected virtual void OnFooterChanged(object oldValue, object newValue)
        {
            EnsureCompositeCollection();
            if (oldValue != null)
            {
                _CompositeCollection.Remove(oldValue);
            }
            if (newValue != null)
            {

                _CompositeCollection.Add(newValue);
            }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Every generated container is a TokenFieldItem, so each data item gets IsNew and Delete
        /// handling.
        /// </summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new TokenFieldItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            // Any UIElement, such as a footer control, serves as its own container. It is not
            // wrapped and gets no IsNew binding or key handling.
            return (item is TokenFieldItem || item is UIElement);
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            // Only TokenFieldItem containers are prepared; for other elements the base preparation
            // is skipped too.
            if (element is TokenFieldItem)
            {
                // A path-only binding resolves against the container's DataContext, which the base
                // call sets to the item. With an empty path, IsNew stays false.
                if (!string.IsNullOrEmpty(NewMemberPath))
                {

                    ((TokenFieldItem)element).SetBinding(TokenFieldItem.IsNewProperty, new Binding(NewMemberPath));
                }
                base.PrepareContainerForItemOverride(element, item);
            }
        }
        #endregion

        #region Private methods

        private void EnsureCompositeCollection()
        {
            if (_CompositeCollection == null)
            {
                _CompositeCollection = new CompositeCollection();
                // From here on the list shows the composite's contents.
                ItemsSource = _CompositeCollection;
            }
        }
        #endregion

    }
}
