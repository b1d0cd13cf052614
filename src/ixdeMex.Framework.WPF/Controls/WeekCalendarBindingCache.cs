/*
 * Resolves which properties of the ItemsSource's element type the parent WeekCalendar's
 * DayBinding, BeginTimeBinding and EndTimeBinding point to, caches them, and uses them to write a
 * day and time range into an item. Lookup is lazy: the first read of any of the three properties
 * resolves all of them at once, and Reset makes the next read resolve them again, so a changed
 * ItemsSource or binding can be picked up.
 */
using System;
using System.Reflection;

using ixdeMex.Framework.WPF.Helpers;

namespace ixdeMex.Framework.WPF.Controls
{
    public class WeekCalendarBindingCache
    {
        private readonly WeekCalendar _Parent;
        private bool _Initialized = false;
        private PropertyInfo _DayPropertyInfo;
        private PropertyInfo _BeginTimePropertyInfo;
        private PropertyInfo _EndTimePropertyInfo;

        public WeekCalendarBindingCache(WeekCalendar parent)
        {
            if (parent is null) throw new ArgumentException("parent");
            _Parent = parent;
        }

        public PropertyInfo DayPropertyInfo
        {
            get
            {
                EnsureInitialized();
                return _DayPropertyInfo;
            }
        }

        public PropertyInfo BeginTimePropertyInfo
        {
            get
            {
                EnsureInitialized();
                return _BeginTimePropertyInfo;
            }
        }

        public PropertyInfo EndTimePropertyInfo
        {
            get
            {
                EnsureInitialized();
                return _EndTimePropertyInfo;
            }
        }

        public void Reset()
        {
            _Initialized = false;
        }

        /// <summary>
        /// When ItemsSource is null the flag is still set, so the cached properties keep their
        /// earlier values, or stay null, until Reset is called.
        /// </summary>
        private void EnsureInitialized()
        {
            if (!_Initialized)
            {
                var itemsSource = _Parent.ItemsSource;
                if (itemsSource is object)
                {
                    // The lookup uses the element type of the ItemsSource collection, not the
                    // collection type itself.
                    var type = TypeHelper.GetElementType(itemsSource.GetType());
                    _DayPropertyInfo = BindingHelper.GetPropertyFromBinding(type, _Parent.DayBinding);
                    _BeginTimePropertyInfo = BindingHelper.GetPropertyFromBinding(type, _Parent.BeginTimeBinding);
                    _EndTimePropertyInfo = BindingHelper.GetPropertyFromBinding(type, _Parent.EndTimeBinding);
                }
                _Initialized = true;
            }
        }

        /// <summary>
        /// Each resolved property is written even if another one is missing, so a false result can
        /// follow a partial update.
        /// </summary>
        public bool UpdateItem(object item, DayOfWeek day, TimeSpan beginTime, TimeSpan endTime)
        {
            if (item is null)
                return false;

            bool result = true;

            // Day
            if (DayPropertyInfo is object)
                DayPropertyInfo.SetValue(item, day);
            else
                result = false;

            // Begin
            if (BeginTimePropertyInfo is object)
                BeginTimePropertyInfo.SetValue(item, beginTime);
            else
                result = false;

            // End
            if (EndTimePropertyInfo is object)
                EndTimePropertyInfo.SetValue(item, endTime);
            else
                result = false;

            return result;
        }
    }
}
