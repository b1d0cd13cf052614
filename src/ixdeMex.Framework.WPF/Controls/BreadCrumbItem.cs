/*
 * A Button used as each breadcrumb entry; its static constructor makes a style keyed to
 * BreadCrumbItem apply.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class BreadCrumbItem : Button
    {
        public BreadCrumbItem()
        {
        }

        static BreadCrumbItem()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(BreadCrumbItem), (PropertyMetadata)new FrameworkPropertyMetadata((object)typeof(BreadCrumbItem)));
        }
    }
}
