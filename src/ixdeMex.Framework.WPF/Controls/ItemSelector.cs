/*
 * Implements a two-list picker in which items move between an "unselected" IList and a "selected"
 * IList that the caller supplies. The control finds two ListBox template parts in OnApplyTemplate
 * and routes six shared routed commands, plus double clicks, to handlers that read each ListBox's
 * current selection and then edit the backing lists. The unselected ListBox's view is filtered by
 * a case-insensitive substring match on one property, chosen by DisplayMemberPath. The accessor
 * for that property is rebuilt whenever the items or DisplayMemberPath change, and the predicate
 * is rebuilt afterwards. Nothing is enabled until both template parts and both lists are present.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ixdeMex.Framework.WPF.Helpers;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    [TemplatePart( Name = PART_UnselectedList, Type = typeof( System.Windows.Controls.ListBox ) )]
    [TemplatePart( Name = PART_SelectedList, Type = typeof( System.Windows.Controls.ListBox ) )]
    public class ItemSelector : Control
    {
        /// <summary>
        /// These command objects are static and shared by every instance; each instance binds its
        /// own handlers in the constructor, so a template element that invokes one of them reaches
        /// the ItemSelector it sits in.
        /// </summary>
        public static readonly ICommand MoveUpSelectedItem = new RoutedCommand();
        public static readonly ICommand MoveDownSelectedItem = new RoutedCommand();
        public static readonly ICommand AddSelectedItems = new RoutedCommand();
        public static readonly ICommand RemoveSelectedItems = new RoutedCommand();
        public static readonly ICommand AddAllItems = new RoutedCommand();
        public static readonly ICommand RemoveAllItems = new RoutedCommand();

        static ItemSelector()
        {
            // Makes WPF look up the default style whose key is this type, which is where the
            // template with the two named list parts comes from.
            DefaultStyleKeyProperty.OverrideMetadata( typeof( ItemSelector ), new FrameworkPropertyMetadata( typeof( ItemSelector ) ) );
        }

        public ItemSelector()
        {
            CommandBindings.Add( new CommandBinding( MoveUpSelectedItem, (ExecutedRoutedEventHandler) MoveUpSelectedItem_Executed, (CanExecuteRoutedEventHandler) MoveUpSelectedItem_CanExecute ) );
            CommandBindings.Add( new CommandBinding( MoveDownSelectedItem, (ExecutedRoutedEventHandler) MoveDownSelectedItem_Executed, (CanExecuteRoutedEventHandler) MoveDownSelectedItem_CanExecute ) );
            CommandBindings.Add( new CommandBinding( AddSelectedItems, (ExecutedRoutedEventHandler) AddSelectedItems_Executed, (CanExecuteRoutedEventHandler) AddSelectedItems_CanExecute ) );
            CommandBindings.Add( new CommandBinding( RemoveSelectedItems, (ExecutedRoutedEventHandler) RemoveSelectedItems_Executed, (CanExecuteRoutedEventHandler) RemoveSelectedItems_CanExecute ) );
            CommandBindings.Add( new CommandBinding( AddAllItems, (ExecutedRoutedEventHandler) AddAllItems_Executed, (CanExecuteRoutedEventHandler) AddAllItems_CanExecute ) );
            CommandBindings.Add( new CommandBinding( RemoveAllItems, (ExecutedRoutedEventHandler) RemoveAllItems_Executed, (CanExecuteRoutedEventHandler) RemoveAllItems_CanExecute ) );
            // Double clicks reach ListBoxItem_MouseDoubleClick, which uses the click's original
            // source to work out which of the two lists was clicked.
            AddHandler( MouseDoubleClickEvent, (RoutedEventHandler) ListBoxItem_MouseDoubleClick );
        }

        /// <summary>
        /// Every CanExecute handler checks this first, and every Executed handler relies on it
        /// having passed. If a template lacks either part, or either list is unset, all commands
        /// stay disabled.
        /// </summary>
        protected bool CanSelect => _UnselectedList != null && _SelectedList != null && SelectedItems != null && UnselectedItems != null;


        #region dependency properties

        public const string PART_UnselectedList = "PART_UnselectedList";
        /// <summary>
        /// Null until OnApplyTemplate finds the named part. If the part is absent, GetTemplateChild
        /// returns null and the field stays null. A part of another type makes the cast throw.
        /// </summary>
        private System.Windows.Controls.ListBox _UnselectedList;
        public const string PART_SelectedList = "PART_SelectedList";
        private System.Windows.Controls.ListBox _SelectedList;

        /// <summary>
        /// Reads the DisplayMemberPath property of an item as a string. It is null when there is no
        /// usable property, and a null accessor makes any non-empty filter hide every item.
        /// </summary>
        private Func<object, string> _FilterAccessor;

        #region DisplayUnselectedItemsFilter

        public static readonly DependencyProperty DisplayUnselectedItemsFilterProperty =
            DependencyProperty.Register( nameof(DisplayUnselectedItemsFilter), typeof( bool ), typeof( ItemSelector ),
                new FrameworkPropertyMetadata( false ) );

        public bool DisplayUnselectedItemsFilter {
            get => (bool) GetValue( DisplayUnselectedItemsFilterProperty );
            set => SetValue( DisplayUnselectedItemsFilterProperty, value );
        }

        #endregion

        #region UnselectedItemsFilter

        public static readonly DependencyProperty UnselectedItemsFilterProperty = DependencyProperty.Register( nameof(UnselectedItemsFilter), typeof( string ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as object, OnUnselectedItemsFilterChanged ) );

        public string UnselectedItemsFilter {
            get => (string) GetValue( UnselectedItemsFilterProperty );
            set => SetValue( UnselectedItemsFilterProperty, value );
        }

        private static void OnUnselectedItemsFilterChanged( DependencyObject d, DependencyPropertyChangedEventArgs e )
        {
            ((ItemSelector) d).OnUnselectedItemsFilterChanged( (string) e.OldValue, (string) e.NewValue );
        }

        private void OnUnselectedItemsFilterChanged( string oldValue, string newValue )
        {
            // BuildFilter is rerun because it reads the filter text when it builds the predicate,
            // and assigning a new predicate makes the view refresh.
            UpdateFilter();
        }

        #endregion

        #region UnselectedItemsFilterWatermark

        public static readonly DependencyProperty UnselectedItemsFilterWatermarkProperty = DependencyProperty.Register( nameof(UnselectedItemsFilterWatermark), typeof( string ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public string UnselectedItemsFilterWatermark {
            get => (string) GetValue( UnselectedItemsFilterWatermarkProperty );
            set => SetValue( UnselectedItemsFilterWatermarkProperty, value );
        }

        #endregion

        #region UnselectedItems

        public static readonly DependencyProperty UnselectedItemsProperty = DependencyProperty.Register( nameof(UnselectedItems), typeof( IList ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as object, OnUnselectedItemsChanged ) );

        public IList UnselectedItems {
            get => (IList) GetValue( UnselectedItemsProperty );
            set => SetValue( UnselectedItemsProperty, value );
        }

        private static void OnUnselectedItemsChanged( DependencyObject d, DependencyPropertyChangedEventArgs e )
        {
            ((ItemSelector) d).OnUnselectedItemsChanged( (IList) e.OldValue, (IList) e.NewValue );
        }

        private void OnUnselectedItemsChanged( IList oldValue, IList newValue )
        {
            // The accessor must be rebuilt before UpdateFilter, because BuildFilter captures the
            // _FilterAccessor that exists at the moment it runs. A new list can have a different
            // element type.
            EnsureFilterAccessor();
            UpdateFilter();
        }

        #endregion

        #region UnselectedItemsHeader

        public static readonly DependencyProperty UnselectedItemsHeaderProperty = DependencyProperty.Register( nameof(UnselectedItemsHeader), typeof( object ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public object UnselectedItemsHeader {
            get => GetValue( UnselectedItemsHeaderProperty );
            set => SetValue( UnselectedItemsHeaderProperty, value );
        }

        #endregion

        #region UnselectedItemsHeaderTemplate

        public static readonly DependencyProperty UnselectedItemsHeaderTemplateProperty = DependencyProperty.Register( nameof(UnselectedItemsHeaderTemplate), typeof( DataTemplate ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public DataTemplate UnselectedItemsHeaderTemplate {
            get => (DataTemplate) GetValue( UnselectedItemsHeaderTemplateProperty );
            set => SetValue( UnselectedItemsHeaderTemplateProperty, value );
        }

        #endregion

        #region UnselectedItemsHeaderTemplateSelector

        public static readonly DependencyProperty UnselectedItemsHeaderTemplateSelectorProperty = DependencyProperty.Register( nameof(UnselectedItemsHeaderTemplateSelector), typeof( DataTemplateSelector ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public DataTemplateSelector UnselectedItemsHeaderTemplateSelector {
            get => (DataTemplateSelector) GetValue( UnselectedItemsHeaderTemplateSelectorProperty );
            set => SetValue( UnselectedItemsHeaderTemplateSelectorProperty, value );
        }

        #endregion

        #region UnselectedItemsHeaderStringFormat

        public static readonly DependencyProperty UnselectedItemsHeaderStringFormatProperty = DependencyProperty.Register( nameof(UnselectedItemsHeaderStringFormat), typeof( string ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public string UnselectedItemsHeaderStringFormat {
            get => Conversions.ToString( GetValue( UnselectedItemsHeaderStringFormatProperty ) );
            set => SetValue( UnselectedItemsHeaderStringFormatProperty, value );
        }

        #endregion

        #region SelectedItems

        public static readonly DependencyProperty SelectedItemsProperty = DependencyProperty.Register( nameof(SelectedItems), typeof( IList ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as object, OnSelectedItemsChanged ) );

        public IList SelectedItems {
            get => (IList) GetValue( SelectedItemsProperty );
            set => SetValue( SelectedItemsProperty, value );
        }

        private static void OnSelectedItemsChanged( DependencyObject d, DependencyPropertyChangedEventArgs e )
        {
            ((ItemSelector) d).OnSelectedItemsChanged( (IList) e.OldValue, (IList) e.NewValue );
        }

        private void OnSelectedItemsChanged( IList oldValue, IList newValue )
        {
        }

        #endregion

        #region SelectedItemsHeader

        public static readonly DependencyProperty SelectedItemsHeaderProperty = DependencyProperty.Register( nameof(SelectedItemsHeader), typeof( object ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public object SelectedItemsHeader {
            get => GetValue( SelectedItemsHeaderProperty );
            set => SetValue( SelectedItemsHeaderProperty, value );
        }

        #endregion

        #region SelectedItemsHeaderTemplate

        public static readonly DependencyProperty SelectedItemsHeaderTemplateProperty = DependencyProperty.Register( nameof(SelectedItemsHeaderTemplate), typeof( DataTemplate ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public DataTemplate SelectedItemsHeaderTemplate {
            get => (DataTemplate) GetValue( SelectedItemsHeaderTemplateProperty );
            set => SetValue( SelectedItemsHeaderTemplateProperty, value );
        }

        #endregion

        #region SelectedItemsHeaderTemplateSelector

        public static readonly DependencyProperty SelectedItemsHeaderTemplateSelectorProperty = DependencyProperty.Register( nameof(SelectedItemsHeaderTemplateSelector), typeof( DataTemplateSelector ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public DataTemplateSelector SelectedItemsHeaderTemplateSelector {
            get => (DataTemplateSelector) GetValue( SelectedItemsHeaderTemplateSelectorProperty );
            set => SetValue( SelectedItemsHeaderTemplateSelectorProperty, value );
        }

        #endregion

        #region SelectedItemsHeaderStringFormat

        public static readonly DependencyProperty SelectedItemsHeaderStringFormatProperty = DependencyProperty.Register( nameof(SelectedItemsHeaderStringFormat), typeof( string ), typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );

        public string SelectedItemsHeaderStringFormat {
            get => Conversions.ToString( GetValue( SelectedItemsHeaderStringFormatProperty ) );
            set => SetValue( SelectedItemsHeaderStringFormatProperty, value );
        }

        #endregion

        #region DisplayMemberPath

        /// <summary>
        /// Adding this as an owner of the existing ItemsControl property keeps the same property
        /// identity. The callback added here rebuilds the filter accessor for the new path.
        /// </summary>
        public static readonly DependencyProperty DisplayMemberPathProperty =
            ItemsControl.DisplayMemberPathProperty.AddOwner( typeof( ItemSelector ), new FrameworkPropertyMetadata( null as object, OnDisplayMemberPathChanged ) );

        public string DisplayMemberPath {
            get => (string) GetValue( DisplayMemberPathProperty );
            set => SetValue( DisplayMemberPathProperty, value );
        }

        private static void OnDisplayMemberPathChanged( DependencyObject d, DependencyPropertyChangedEventArgs e )
        {
            ((ItemSelector) d).OnDisplayMemberPathChanged( (string) e.OldValue, (string) e.NewValue );
        }

        private void OnDisplayMemberPathChanged( string oldValue, string newValue )
        {
            // Same order as for a new list: accessor first, then the predicate that captures it.
            EnsureFilterAccessor();
            UpdateFilter();
        }

        #endregion

        #region FooterTemplate

        public static readonly DependencyProperty FooterTemplateProperty = ListBox.FooterTemplateProperty.AddOwner( typeof( ItemSelector ), new FrameworkPropertyMetadata( null as PropertyChangedCallback ) );
        public DataTemplate FooterTemplate {
            get => (DataTemplate) GetValue( FooterTemplateProperty );
            set => SetValue( FooterTemplateProperty, value );
        }

        #endregion

        #region MoveUpSelectedItem

        private void MoveUpSelectedItem_CanExecute( object sender, CanExecuteRoutedEventArgs e )
        {
            // IndexOf greater than 0 rules out both the first item and an item missing from
            // SelectedItems, where IndexOf returns -1. Exactly one item must be selected.
            e.CanExecute = CanSelect && _SelectedList.SelectedItems.Count == 1 && SelectedItems.IndexOf( _SelectedList.SelectedItems[0] ) > 0;
        }

        protected void MoveUpSelectedItem_Executed( object sender, ExecutedRoutedEventArgs e )
        {
            // Example: SelectedItems [A,B,C] with B highlighted. B is at index 1; removing it
            // gives [A,C]; inserting at 0 gives [B,A,C]. B is then added back to the ListBox
            // selection so that repeated Move Up calls keep acting on it.
            var tmp = _SelectedList.SelectedItems[0];
            int current = SelectedItems.IndexOf( tmp );
            SelectedItems.Remove( tmp );
            SelectedItems.Insert( current - 1, tmp );
            _SelectedList.SelectedItems.Add( tmp );
        }

        #endregion

        #region MoveDownSelectedItem

        private void MoveDownSelectedItem_CanExecute( object sender, CanExecuteRoutedEventArgs e )
        {
            // The upper bound of Count - 1 means that after the removal below, current + 1 is at
            // most the new Count, so Insert never goes out of range.
            e.CanExecute = CanSelect && _SelectedList.SelectedItems.Count == 1 && SelectedItems.IndexOf( _SelectedList.SelectedItems[0] ) < SelectedItems.Count - 1;
        }

        protected void MoveDownSelectedItem_Executed( object sender, ExecutedRoutedEventArgs e )
        {
            // Example: [A,B,C] with B highlighted. B is at index 1; removing it gives [A,C];
            // inserting at 2 gives [A,C,B], and B is selected again.
            var tmp = _SelectedList.SelectedItems[0];
            int current = SelectedItems.IndexOf( tmp );
            SelectedItems.Remove( tmp );
            SelectedItems.Insert( current + 1, tmp );
            _SelectedList.SelectedItems.Add( tmp );
        }

        #endregion

        #region AddSelectedItems

        private void AddSelectedItems_CanExecute( object sender, CanExecuteRoutedEventArgs e )
        {
            e.CanExecute = CanSelect;
            if ( CanSelect )
            {
                // The command parameter counts as a reorder request only when it is already an
                // item of the selected list and that list holds more than one item. Otherwise the
                // command is enabled only if something is highlighted in the unselected list.
                bool hasSelectedReorder = _SelectedList.Items.Contains( e.Parameter ) && _SelectedList.Items.Count > 1;
                bool hasUnselectedSelected = _UnselectedList.SelectedItems.Count > 0;
                e.CanExecute = hasUnselectedSelected || hasSelectedReorder;
            }
        }

        protected void AddSelectedItems_Executed( object sender, ExecutedRoutedEventArgs e )
        {
            // These are the same two tests as in CanExecute, evaluated again at execution time.
            // When both are true, the reorder branch wins and nothing is moved between the lists.
            bool hasSelectedReorder = _SelectedList.Items.Contains( e.Parameter ) && _SelectedList.Items.Count > 1;
            bool hasUnselectedSelected = _UnselectedList.SelectedItems.Count > 0;
            if ( hasSelectedReorder )
            {
                Console.WriteLine( $"Reposition {InsertPosition}" );
            }
            else if ( hasUnselectedSelected )
            {
                // The highlighted items are copied into a list first, because removing them from
                // UnselectedItems can change the ListBox's own selection while it is being read.
                // Moved items are appended after the existing selected items, in the ListBox's
                // selection order.
                var selectedItems = _UnselectedList.SelectedItems.Cast<object>().ToList();
                RemoveAll( UnselectedItems, selectedItems );
                AddRange( SelectedItems, selectedItems );
            }
        }

        #endregion

        #region RemoveSelectedItems

        private void RemoveSelectedItems_CanExecute( object sender, CanExecuteRoutedEventArgs e )
        {
            // Any number of highlighted items in the selected list enables the removal; the
            // unselected list's state does not matter here.
            e.CanExecute = CanSelect && _SelectedList.SelectedItems.Count > 0;
        }

        protected void RemoveSelectedItems_Executed( object sender, ExecutedRoutedEventArgs e )
        {
            // The items are snapshotted for the same reason as when adding. They return to the end
            // of UnselectedItems, so their earlier position there is not restored.
            var selectedItems = _SelectedList.SelectedItems.Cast<object>().ToList();
            RemoveAll( SelectedItems, selectedItems );
            AddRange( UnselectedItems, selectedItems );
        }

        #endregion

        #region AddAllItems

        private void AddAllItems_CanExecute( object sender, CanExecuteRoutedEventArgs e )
        {
            // Items is the filtered view, so this Count covers only the items that pass the
            // current filter. Typing a filter that matches nothing disables Add All even while
            // UnselectedItems still holds items.
            e.CanExecute = CanSelect && _UnselectedList.Items.Count > 0;
        }

        protected void AddAllItems_Executed( object sender, ExecutedRoutedEventArgs e )
        {
            // Only the items visible through the filter move. Example: the list is
            // {"Apple","Banana","Cherry"} and the filter is "an", so only Banana moves; Apple and
            // Cherry stay unselected.
            var items = _UnselectedList.Items.Cast<object>().ToList();
            RemoveAll( UnselectedItems, items );
            AddRange( SelectedItems, items );
        }

        #endregion

        #region RemoveAllItems

        private void RemoveAllItems_CanExecute( object sender, CanExecuteRoutedEventArgs e )
        {
            e.CanExecute = CanSelect && _SelectedList.Items.Count > 0;
        }

        protected void RemoveAllItems_Executed( object sender, ExecutedRoutedEventArgs e )
        {
            // The view's items are captured before Clear, because clearing the backing list
            // empties the view. The selected list has no filter, so this covers every selected
            // item.
            var items = _SelectedList.Items.Cast<object>().ToList();
            SelectedItems.Clear();
            AddRange( UnselectedItems, items );
        }

        #endregion

        #region InsertPosition

        public static readonly DependencyProperty InsertPositionProperty =
            DependencyProperty.Register( nameof(InsertPosition), typeof( int ), typeof( ItemSelector ), new FrameworkPropertyMetadata( 0 ) );

        public int InsertPosition
        {
            get => (int) GetValue( InsertPositionProperty );
            set => SetValue( InsertPositionProperty, value );
        }

        #endregion

        #endregion

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The predicate is removed from the list of the previous template before the field is
            // replaced, so that list does not keep filtering.
            ClearFilter();
            _UnselectedList = (System.Windows.Controls.ListBox) GetTemplateChild( PART_UnselectedList );
            // The filter is applied as soon as the new unselected list is known. _SelectedList is
            // not needed for filtering and is fetched afterwards.
            UpdateFilter();
            _SelectedList = (System.Windows.Controls.ListBox) GetTemplateChild( PART_SelectedList );
        }

        private void ClearFilter()
        {
            if ( _UnselectedList != null )
            {
                // A null Filter on an ItemCollection shows every item.
                _UnselectedList.Items.Filter = null;
            }
        }

        private void UpdateFilter()
        {
            if ( _UnselectedList != null )
            {
                _UnselectedList.Items.Filter = BuildFilter();
            }
        }

        private void EnsureFilterAccessor()
        {
            _FilterAccessor = null;
            // An accessor is built only when there are items and a property name. In every other
            // case it stays null, so a non-empty filter hides everything.
            if ( UnselectedItems != null && !string.IsNullOrEmpty( DisplayMemberPath ) )
            {
                // The property is looked up on the element type that TypeHelper reports for the
                // list's runtime type, not on each item. GetProperty matches a single property
                // name, so a dotted path such as "Address.City" finds nothing and leaves the
                // accessor null.
                var elementType = TypeHelper.GetElementType( UnselectedItems.GetType() );
                var pi = elementType?.GetProperty( DisplayMemberPath );
                if ( pi != null )
                {
                    // The "as string" cast gives null for values that are not strings, such as
                    // numbers, so those items never match a non-empty filter.
                    _FilterAccessor = x => pi.GetValue( x ) as string;
                }
            }
        }

        private Predicate<object> BuildFilter()
        {
            // An empty or null filter text shows every item, whether or not an accessor exists.
            if ( string.IsNullOrEmpty( UnselectedItemsFilter ) )
                return x => true;

            var accessor = _FilterAccessor;
            if ( accessor == null )
                return x => false;
            return x =>
            {
                string s = accessor( x );
                // This is an ordinal, case-insensitive substring test. Example: filter "an"
                // against "Banana" gives IndexOf 1, so the item is shown. An item whose value is
                // null or empty is hidden.
                return !string.IsNullOrEmpty( s ) && s.IndexOf( UnselectedItemsFilter, StringComparison.OrdinalIgnoreCase ) >= 0;
            };
        }

        private void ListBoxItem_MouseDoubleClick( object sender, RoutedEventArgs e )
        {
            // The search walks up from the element that was actually double-clicked to the
            // enclosing list. Clicks outside both parts match neither branch and are ignored.
            var listBox = TreeHelper.FindParent<ListBox>( e.OriginalSource as DependencyObject, false, null );
            // The command's own CanExecute is checked first, so a double click does nothing in the
            // cases where the matching button would be disabled. A null parameter means the add
            // command never takes its reorder branch here.
            if ( listBox == _UnselectedList && AddSelectedItems.CanExecute( null ) )
            {
                AddSelectedItems.Execute( null );
            }
            else if ( listBox == _SelectedList && RemoveSelectedItems.CanExecute( null ) )
            {
                RemoveSelectedItems.Execute( null );
            }
        }

        private void AddRange( IList items, IEnumerable toAdd )
        {
            // Items are added in the order in which toAdd enumerates them, each at the end of the
            // target list.
            foreach ( var x in toAdd )
                items.Add( x );
        }

        private void RemoveAll( IList items, IEnumerable toRemove )
        {
            // IList.Remove deletes one occurrence for each entry in toRemove. An entry that occurs
            // twice in the target but once in toRemove leaves one copy behind.
            foreach ( var x in toRemove )
                items.Remove( x );
        }

    }
}
