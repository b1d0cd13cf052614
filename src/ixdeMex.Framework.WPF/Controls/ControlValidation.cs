using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    // This helper class facilitates our ability to determine if an entire tree of UI-elements are valid.
    // This is useful  when you have several fields (each possibly having their own validation) and an OK button 
    // you need to evaluate to see if all fields are valid before enabling, otherwise having it disabled.
    public sealed class ControlValidation
    {
        
        public static bool LogicalTreeIsValid(DependencyObject obj)
        {
            // Only direct logical children are taken, each one recursed into; an element with no
            // children counts as valid, so an empty tree returns true.
            var controls = LogicalTreeHelper.GetChildren(obj).OfType<DependencyObject>();

            return controls.All(x => IsValid(x));
        }

        private static bool IsValid(DependencyObject obj)
        {
            if(Validation.GetHasError(obj))return false;

            if (obj is ItemsControl)
            {
                var control = (ItemsControl)obj;

                // Only realized containers are checked; with virtualization, items never generated
                // return null and are skipped, so their errors go unseen.
                var subControls = Enumerable.Range(0, control.Items.Count)
                                            .Select(I => control.ItemContainerGenerator.ContainerFromIndex(I))
                                            .Where(x => x != null);

                return subControls.All(x => IsValid(x));
            }

            // Non-items controls fall through to their logical children, which keeps the recursion
            // going through panels and content.
            return LogicalTreeIsValid(obj);
        }


    }
}
