/*
 * Keeps a read-only list of token containers in step with the ItemsSource of a TokenTextBox, one
 * token per source item at the same index. UpdateItemsSource detaches from the old source,
 * rebuilds every token, raises Updated with Reset, then listens to the new source. Each later
 * collection change is applied to the internal list at the source's indexes and re-raised through
 * Updated, with token containers in place of the source items. Each token is a TokenFieldItem
 * inside an InlineUIContainer, taking its style and templates from the parent.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TokenGenerator : ReadOnlyCollection<TokenItemContainer>
    {
        /// <summary>
        /// Supplies both the items to tokenize and the style and template values copied onto each
        /// token; the constructor rejects null.
        /// </summary>
        private readonly TokenTextBox _Parent;

        public delegate void UpdatedEventHandler(object sender, NotifyCollectionChangedEventArgs e);

        /// <summary>
        /// The event args carry TokenItemContainer objects, not the source items, so listeners can
        /// apply the same change to their own inline content.
        /// </summary>
        public event UpdatedEventHandler Updated;

        /// <summary>
        /// The base collection wraps this new list, and the protected Items gives this class write
        /// access while callers only read.
        /// </summary>
        public TokenGenerator(TokenTextBox parent) : base(new List<TokenItemContainer>())
        {
            if (ReferenceEquals(parent, null))
            {
                throw new ArgumentNullException(nameof(parent));
            }
            _Parent = parent;
        }

        public void UpdateItemsSource(IEnumerable oldSource, IEnumerable newSource)
        {
            // Unsubscribing first keeps the old source from changing tokens after the switch; the
            // weak event manager keeps the source from holding this generator alive.
            if (oldSource is INotifyCollectionChanged)
            {
                CollectionChangedEventManager.RemoveHandler((INotifyCollectionChanged)oldSource, OnItemsSourceCollectionChanged);
            }

            // This rebuild reads the parent's ItemsSource, not newSource, so the parent must
            // already hold the new source when this is called.
            RegenerateTokens();
            Updated?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));

            if (newSource is INotifyCollectionChanged)
            {
                CollectionChangedEventManager.AddHandler((INotifyCollectionChanged)newSource, OnItemsSourceCollectionChanged);
            }
        }

        /// <summary>
        /// Token indexes mirror source indexes. Example: tokens [ta, tb]; adding c at index 1
        /// inserts tc there, giving [ta, tc, tb].
        /// </summary>
        private void OnItemsSourceCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    {
                        List<TokenItemContainer> AddedTokens = AddTokens(e.NewItems, e.NewStartingIndex);
                        Updated?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, AddedTokens, e.NewStartingIndex));

                        break;
                    }
                case NotifyCollectionChangedAction.Remove:
                    {
                        List<TokenItemContainer> OldTokens = RemoveTokens(e.OldItems, e.OldStartingIndex);
                        Updated?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, OldTokens, e.OldStartingIndex));

                        break;
                    }
                // A replace removes the old count at OldStartingIndex, then inserts the new items
                // at NewStartingIndex.
                case NotifyCollectionChangedAction.Replace:
                    {
                        List<TokenItemContainer> OldTokens = RemoveTokens(e.OldItems, e.OldStartingIndex);
                        List<TokenItemContainer> AddedTokens = AddTokens(e.NewItems, e.NewStartingIndex);
                        Updated?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, AddedTokens, OldTokens, e.NewStartingIndex));

                        break;
                    }
                case NotifyCollectionChangedAction.Move:
                    {
                        List<TokenItemContainer> MovedTokens = MoveTokens(e.OldItems, e.OldStartingIndex, e.NewStartingIndex);
                        Updated?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Move, MovedTokens, e.OldStartingIndex, e.NewStartingIndex));

                        break;
                    }
                case NotifyCollectionChangedAction.Reset:
                    {
                        RegenerateTokens();
                        Updated?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));

                        break;
                    }
            }
        }

        /// <summary>
        /// Inserts at consecutive indexes so the source order is kept; two items at index 3 land at
        /// 3 and 4. Null items yield an empty list.
        /// </summary>
        private List<TokenItemContainer> AddTokens(IList items, int index)
        {
            List<TokenItemContainer> AddedTokens = new List<TokenItemContainer>();

            if (items is object)
            {
                foreach (var item in items)
                {
                    TokenItemContainer NewToken = CreateToken(item);

                    Items.Insert(index, NewToken);
                    AddedTokens.Add(NewToken);
                    index += 1;
                }
            }

            return AddedTokens;
        }

        /// <summary>
        /// Each item is removed at oldIndex + i and reinserted at newIndex + i. Example: [A, B, C,
        /// D], moving one item from 0 to 2, gives [B, C, D] after the removal, then [B, C, A, D].
        /// </summary>
        private List<TokenItemContainer> MoveTokens(IList items, int oldIndex, int newIndex)
        {
            List<TokenItemContainer> MovedTokens = new List<TokenItemContainer>();

            if (items is object)
            {
                int count = items.Count - 1;

                for (int i = 0; i <= count; i++)
                {
                    int oldTokenIndex = oldIndex + i;
                    int newTokenIndex = newIndex + i;
                    TokenItemContainer movedToken = Items[oldTokenIndex];

                    MovedTokens.Add(movedToken);
                    Items.RemoveAt(oldTokenIndex);
                    Items.Insert(newTokenIndex, movedToken);
                }
            }

            return MovedTokens;
        }

        /// <summary>
        /// Removes at the same index each time because every removal shifts later tokens down. For
        /// two items at index 1 of [A, B, C, D], it returns [B, C] and leaves [A, D]; only the
        /// count of items is used.
        /// </summary>
        private List<TokenItemContainer> RemoveTokens(IList items, int index)
        {
            List<TokenItemContainer> ReturnValue = new List<TokenItemContainer>();

            if (items is object)
            {
                foreach (var item in items)
                {
                    ReturnValue.Add(this[index]);
                    Items.RemoveAt(index);
                }
            }

            return ReturnValue;
        }

        /// <summary>
        /// A null ItemsSource leaves the list empty.
        /// </summary>
        private void RegenerateTokens()
        {
            Items.Clear();

            if (_Parent.ItemsSource is object)
            {
                foreach (var item in _Parent.ItemsSource)
                {
                    TokenItemContainer NewToken = CreateToken(item);
                    Items.Add(NewToken);
                }
            }
        }

        private TokenItemContainer CreateToken(object item)
        {
            var TokenContainer = new TokenFieldItem();
            PrepareItemContainer(TokenContainer, item);

            // Wrapping the control in an InlineUIContainer with centered baseline lets it sit
            // among text runs.
            InlineUIContainer Container = new InlineUIContainer(TokenContainer);
            Container.BaselineAlignment = BaselineAlignment.Center;

            return new TokenItemContainer(Container, TokenContainer);
        }

        private void PrepareItemContainer(TokenFieldItem container, object item)
        {
            // Setting both DataContext and Content to the item lets bindings in the style and
            // template resolve against it.
            container.SetValue(FrameworkElement.DataContextProperty, item);
            container.SetValue(ContentControl.ContentProperty, item);

            SetContainerProperty(TokenTextBox.ItemContainerStyleProperty, container, FrameworkElement.StyleProperty);
            SetContainerProperty(TokenTextBox.ItemTemplateProperty, container, ContentControl.ContentTemplateProperty);
            SetContainerProperty(TokenTextBox.ItemTemplateSelectorProperty, container, ContentControl.ContentTemplateSelectorProperty);
        }

        /// <summary>
        /// Copies a value only when the parent's value isn't UnsetValue; otherwise the container
        /// keeps its own.
        /// </summary>
        private void SetContainerProperty(DependencyProperty parentProperty, TokenFieldItem container, DependencyProperty containerProperty)
        {
            object Value = _Parent.GetValue(parentProperty);
            if (Value != DependencyProperty.UnsetValue)
            {
                container.SetValue(containerProperty, Value);
            }
        }
    }
}
