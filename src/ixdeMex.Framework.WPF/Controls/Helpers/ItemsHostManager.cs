using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    /// <summary>
    /// Provides the abillity to find children of the item hosts of ItemsControls.
    /// </summary>
    public class ItemsHostManager
    {
        /// <summary>
        /// Variable to store items host.
        /// </summary>
        private Panel _ItemsHost;

        /// <summary>
        /// Variable to store items presenter.
        /// </summary>
        private ItemsPresenter _ItemsPresenter;

        /// <summary>
        /// Initializes a new instance of the <see cref="ItemsHostManager"/> class.
        /// </summary>
        public ItemsHostManager()
        {
        }

        /// <summary>
        /// Attaches the specified dependency object to search for panel and items presenters
        /// </summary>
        /// <param name="target">Dependency object to search for panel and items presenters</param>
        public void Attach(DependencyObject target)
        {
            // A panel marked as items host is preferred; the presenter is kept only as a fallback,
            // because its panel may not exist until the template is applied.
            _ItemsHost = TreeHelper.FindChild<Panel>(target, (x) => x.IsItemsHost);
            if (_ItemsHost is null)
            {
                // When a host panel was found the presenter field is not touched, so a value from
                // an earlier Attach can remain but is never consulted.
                _ItemsPresenter = TreeHelper.FindChild<ItemsPresenter>(target);
            }
        }

        /// <summary>
        /// Clears the properties saved for later retrieval
        /// </summary>
        public void Detach()
        {
            _ItemsHost = null;
            _ItemsPresenter = null;
        }

        /// <summary>
        /// Retrieves a list of all children of provided type
        /// </summary>
        /// <param name="additionalCheck">Additional check for the items that meet the base requirements</param>
        /// <returns>A list containing all children of provided type</returns>
        public List<T> GetChildren<T>(Func<T, bool> additionalCheck = null) where T : DependencyObject
        {
            List<T> result;
            Panel panel = GetPanel();
            // Before Attach, after Detach, or when no panel was found, an empty list is returned
            // instead of null.
            if (panel is object)
            {
                result = TreeHelper.GetChildren(panel, additionalCheck);
            }
            else
            {
                result = new List<T>();
            }

            return result;
        }

        /// <summary>
        /// Retrieves the panel for the last attachment
        /// </summary>
        /// <returns>The panel of the last attachment</returns>
        private Panel GetPanel()
        {
            Panel result;
            if (_ItemsHost is object)
            {
                result = _ItemsHost;
            }
            else if (_ItemsPresenter is object)
            {
                // The panel is looked up again on every call, so a presenter whose template was
                // applied after Attach still yields its panel.
                result = TreeHelper.FindChild<Panel>(_ItemsPresenter, (x) => x.IsItemsHost);
            }
            else
            {
                result = null;
            }

            return result;
        }
    }
}
