using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    ///   A collection of icons
    /// </summary>
    public class IconCollection : ObservableCollection<Icon>
    {
        /// <summary>
        ///   A hash map connecting icon keys to icons
        /// </summary>
        private readonly Dictionary<object, Icon> _KeyMap;

        /// <summary>
        ///   Default Constructor class IconCollection
        /// </summary>
        public IconCollection()
        {
            // Maps keys to icons so GetByKey is a hash lookup rather than a scan of the list.
            _KeyMap = new Dictionary<object, Icon>();
        }

        /// <summary>
        ///   Gets the by key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>Icon.</returns>
        public Icon GetByKey(object key)
        {
            Icon icon = null;
            // Returns null when the key is absent. A null key makes TryGetValue throw.
            _KeyMap.TryGetValue(key, out icon);
            return icon;
        }

        /// <summary>
        ///   Inserts an icon into the collection
        /// </summary>
        /// <param name="index"></param>
        /// <param name="item"></param>
        protected override void InsertItem(int index, Icon item)
        {
            base.InsertItem(index, item);

            // Icons without a key stay in the list but are never found by GetByKey. A duplicate
            // key replaces the earlier mapping, so only the last icon added under that key is
            // returned.
            if (item.HasKey)
                _KeyMap[item.Key] = item;
        }

        /// <summary>
        ///   Removes an icon from the collection
        /// </summary>
        /// <param name="index"></param>
        protected override void RemoveItem(int index)
        {
            var item = Items[index];

            // This drops the key even if another icon in the list shares it, so that icon is no
            // longer found by key.
            if (item.HasKey)
                _KeyMap.Remove(item.Key);

            base.RemoveItem(index);
        }

        /// <summary>
        ///   Sets an item at an index
        /// </summary>
        /// <param name="index"></param>
        /// <param name="item"></param>
        protected override void SetItem(int index, Icon item)
        {
            // The old item's key is removed before the replacement is stored, so a lookup never
            // returns an icon that is no longer in the list.
            if (index <= Items.Count - 1 && Items[index].HasKey)
                _KeyMap.Remove(Items[index].Key);

            base.SetItem(index, item);

            if (item.HasKey)
                _KeyMap[item.Key] = item;
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            // The map is cleared after the list so both end up empty together.
            _KeyMap.Clear();
        }
    }
}
