/*
 * Chooses between two ComboBox templates: SelectedItemTemplate for the item shown in the closed
 * box, and ItemTemplate for every other container, drop-down entries included. SelectTemplate
 * decides by looking at the container's TemplatedParent.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ComboBoxItemTemplateSelector : DataTemplateSelector
    {
        public ComboBoxItemTemplateSelector()
        {
        }

        /// <summary>
        /// Either template may be left unset, in which case SelectTemplate returns null for that
        /// case.
        /// </summary>
        private DataTemplate _SelectedItemTemplate;

        public DataTemplate SelectedItemTemplate
        {
            get
            {
                return _SelectedItemTemplate;
            }

            set
            {
                _SelectedItemTemplate = value;
            }
        }

        private DataTemplate _ItemTemplate;

        public DataTemplate ItemTemplate
        {
            get
            {
                return _ItemTemplate;
            }

            set
            {
                _ItemTemplate = value;
            }
        }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            bool isSelectedItem = false;
            // if the container is templated by the ComboBox itself, the item is shown as the selected item, so set isSelectedItem to true
            if (container is FrameworkElement frameElement)
            {
                // Containers not created from a control template have no TemplatedParent, so they
                // receive ItemTemplate.
                var templateParent = frameElement.TemplatedParent;
                if (templateParent is not null)
                {
                    if (templateParent is ComboBox)
                    {
                        isSelectedItem = true;
                    }
                }
            }

            if (isSelectedItem)
            {
                return SelectedItemTemplate;
            }
            else
            {
                return ItemTemplate;
            }
        }
    }
}
