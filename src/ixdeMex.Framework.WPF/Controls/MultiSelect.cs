/*
 * A ListBox that also exposes a read-only AvailableItems dependency property backed by a
 * collection each instance creates in its constructor. Derived classes reach that collection
 * through AvailableItemsImpl; because the same instance is the published value, changes made to it
 * are seen by anything bound to AvailableItems.
 */
using System.Collections;
using System.Collections.Generic;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;
using DynamicData;
using DynamicData.Binding;

namespace ixdeMex.Framework.WPF.Controls
{
    public class MultiSelect : ListBox
    {

        private static readonly DependencyPropertyKey AvailableItemsPropertyKey = DependencyProperty.RegisterReadOnly("AvailableItems", typeof(IEnumerable), typeof(ListBox), new FrameworkPropertyMetadata(null));

        public static DependencyProperty AvailableItemsProperty = AvailableItemsPropertyKey.DependencyProperty;

        private ObservableCollectionExtended<object> _AvailableItemsImpl;



        /// <summary>
        /// Creating the collection before publishing it means AvailableItems is non-null from
        /// construction onward.
        /// </summary>
        public MultiSelect()
        {
            _AvailableItemsImpl = new ObservableCollectionExtended<object>();
            AvailableItems = AvailableItemsImpl;

        }




        protected ObservableCollectionExtended<object> AvailableItemsImpl
        {
            get
            {
                return _AvailableItemsImpl;
            }
        }
        public IEnumerable AvailableItems
        {
            get
            {
                return (IEnumerable)GetValue(AvailableItemsProperty);
            }

            // The setter writes through the private key, so outside code cannot replace the
            // published collection.
            private set
            {
                SetValue(AvailableItemsPropertyKey, value);
            }
        }

        protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);

        }





    }


}
