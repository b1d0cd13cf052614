using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace System.Windows
{

    /// <summary>
    /// TreeHelper Utility class, provides methods to operate the visual and logical tree
    /// </summary>
    public static class TreeHelper
    {
        /// <summary>
        /// gets the parent of a DependencyObject. can search logical and visual
        /// </summary>
        /// <param name="element">the child element</param>
        /// <returns>the parent</returns>
        public static DependencyObject GetParent(this DependencyObject element, bool recurseIntoPopup = true)
        {
            // A popup lives in its own visual tree, so following PlacementTarget lets upward walks
            // continue from the popup to the element it is placed against; pass false to stop at
            // the popup instead.
            if (recurseIntoPopup)
            {
                if (element is System.Windows.Controls.Primitives.Popup popup && popup.PlacementTarget != null)
                    return popup.PlacementTarget;
            }

            DependencyObject? result;

            // VisualTreeHelper.GetParent throws for non-visuals such as content elements, so only
            // visuals are asked for a visual parent.
            if (element is Visual)
                result = (DependencyObject)VisualTreeHelper.GetParent(element);
            else
                result = null;

            //If no visual parent was found, or the object is not a visual, try the logical parent
            if (result == null)
            {
                // The logical parent is preferred, and the templated parent is only used when
                // there is no logical parent, which covers elements created by a control template.
                if (element is FrameworkElement frameworkElement)
                    result = frameworkElement.Parent == null ? frameworkElement.TemplatedParent : frameworkElement.Parent;
                else if (element is FrameworkContentElement frameworkContentElement)
                    result = frameworkContentElement.Parent == null ? frameworkContentElement.TemplatedParent : frameworkContentElement.Parent;
            }

            return result;
        }

        /// <summary>
        /// search (i.e. walk up) the visual and logical tree for a parent of the passed FrameworkElement
        /// </summary>
        /// <typeparam name="T">the requested parent type</typeparam>
        /// <param name="startingObject">the child</param>
        /// <returns>the requested parent</returns>
        public static T? FindParent<T>(this DependencyObject startingObject, bool checkStartingObject = false, Func<T, bool>? additionalCheck = null)
            where T : DependencyObject
        {
            // By default the starting object itself is skipped, so asking for a parent of the same
            // type as the start returns an ancestor, not the start.
            var element = checkStartingObject ? startingObject : GetParent(startingObject);
            //Tries to get the visual parent, if unsuccesfull tries to get the logical parent, 
            //if unsuccesfull tries to get the templated parent.
            while (element != null)
            {
                // A match of the right type that fails additionalCheck does not end the search;
                // the walk keeps going upward.
                if (element is T found)
                    if (additionalCheck is null || additionalCheck(found))
                        return found;
                element = GetParent(element);
            }
            return null;
        }


        /// <summary>
        /// searches the visual tree for the first child/descendant of the requested type
        /// </summary>
        /// <param name="parent">where to start looking</param>
        /// <param name="additionalCheck">an optional condition the child has to meet</param>
        /// <returns>the first matching child/descendant element</returns>
        public static T? FindChild<T>(this DependencyObject parent, Func<T, bool>? additionalCheck = null) where T : DependencyObject
        {
            // Direct children are all checked before any subtree is entered, so a match at a
            // shallower level under this parent beats a deeper one in an earlier child's subtree.
            // Deeper levels are still searched child by child, so this is not a full breadth-first
            // search.
            var childrenCount = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < childrenCount; i++)
            {
                if (VisualTreeHelper.GetChild(parent, i) is T found && (additionalCheck is null || additionalCheck(found)))
                    return found;
            }
            for (int i = 0; i < childrenCount; i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                var grandChild = FindChild(child, additionalCheck);
                if (grandChild != null)
                    return grandChild;
            }

            return null;
        }

        /// <summary>
        /// Collects every matching descendant, not only direct children. For each parent its direct
        /// matches come first, then the results of each child's subtree in child order. Returns an
        /// empty list when nothing matches.
        /// </summary>
        public static List<T> FindChildren<T>(this DependencyObject parent, Func<T, bool>? additionalCheck = null) where T : DependencyObject
        {
            var results = new List<T>();
            var childrenCount = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < childrenCount; i++)
            {
                if (VisualTreeHelper.GetChild(parent, i) is T found)
                {
                    if (additionalCheck is null)
                        results.Add(found);
                    else if(additionalCheck(found))
                        results.Add(found);
                }
            }
            for (int i = 0; i < childrenCount; i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                var grandChildren = FindChildren(child, additionalCheck);
                results.AddRange(grandChildren);
            }

            return results;
        }

        /// <summary>
        /// Matches on the exact runtime type, so derived types are not included, unlike the generic
        /// overload, which uses an is check.
        /// </summary>
        public static List<DependencyObject> FindChildren(Type targetType, DependencyObject parent, Func<DependencyObject, bool>? additionalCheck = null)
        {
            var results = new List<DependencyObject>();
            var childrenCount = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < childrenCount; i++)
            {
                var foo = VisualTreeHelper.GetChild(parent, i);
                if (foo.GetType() == targetType)
                {
                    if (additionalCheck is null)
                        results.Add(foo);
                    else if (additionalCheck(foo))
                        results.Add(foo);
                }
            }
            for (int i = 0; i < childrenCount; i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                var grandChildren = FindChildren(targetType, child, additionalCheck);
                results.AddRange(grandChildren);
            }

            return results;
        }

        /// <summary>
        /// Looks at direct visual children only; use FindChildren for the whole subtree.
        /// </summary>
        public static List<T> GetChildren<T>(this DependencyObject parent, Func<T, bool>? additionalCheck = null) 
            where T : DependencyObject
        {
            var results = new List<T>();
            var childCount = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i <= childCount - 1; i++)
            {
                var visualChild = VisualTreeHelper.GetChild(parent, i);
                if (visualChild is T child)
                {
                    if (additionalCheck is null || additionalCheck(child))
                        results.Add(child);
                }
            }
            return results;
        }


        #region Layout

        /// <summary>
        /// Determines if one element is a descendant of another element.  This method searches the visual and logical tree.
        /// </summary>
        /// <param name="element">The possible descendant.</param>
        /// <param name="parent">The possible ancestor.</param>
        /// <returns>True if element is a descendant of parent, otherwise false.</returns>
        public static bool IsDescendantOf(this DependencyObject element, DependencyObject parent, bool recurseIntoPopup = true)
        {
            // Walks up with GetParent, so it follows popup placement targets, logical parents and
            // templated parents as well as visual parents. An element counts as its own
            // descendant.
            while (element != null)
            {
                if (element == parent) return true;
                element = GetParent(element, recurseIntoPopup);
            }
            return false;
        }

        /// <summary>
        /// Returns the topmost AdornerLayer for the given visual.
        /// </summary>
        /// <param name="visual">The visual used to look for the AdornerLayer.</param>
        /// <returns>The topmost AdornerLayer.</returns>
        public static System.Windows.Documents.AdornerLayer? GetTopMostAdornerLayer(this Visual visual)
        {
            if (visual is null)
                throw new ArgumentNullException("visual");

            System.Windows.Documents.AdornerLayer? adornerLayer = null;

            // The walk starts at the parent of the visual and goes all the way to the root,
            // overwriting the result at each decorator or presenter, so the last layer found, the
            // one closest to the root, is returned.
            Visual? v = VisualTreeHelper.GetParent(visual) as Visual;
            while (v != null)
            {
                if (v is Documents.AdornerDecorator decorator)
                    adornerLayer = decorator.AdornerLayer;

                else if (v is ScrollContentPresenter scrollContentPresenter)
                    adornerLayer = scrollContentPresenter.AdornerLayer;

                v = VisualTreeHelper.GetParent(v) as Visual;
            }

            return adornerLayer;
        }

        /// <summary>
        /// Depth-first, in child order. An element qualifies only if it is focusable, enabled, not
        /// a focus scope and, for framework elements, visible. A child that fails the test is still
        /// searched, so a focusable element inside a focus scope can be returned.
        /// </summary>
        public static IInputElement? GetFirstFocusableChild(this DependencyObject? dObj)
        {
            int childrenCount;
            DependencyObject childObj;
            IInputElement childElement;
            IInputElement? ret;

            if (dObj is null)
                return null;

            childrenCount = VisualTreeHelper.GetChildrenCount(dObj);
            for (int i = 0, loopTo = childrenCount - 1; i <= loopTo; i++)
            {
                childObj = VisualTreeHelper.GetChild(dObj, i);
                childElement = childObj as IInputElement;

                if (childElement != null && childElement.Focusable && childElement.IsEnabled && (!FocusManager.GetIsFocusScope(childObj) && (!(childObj is FrameworkElement) || ((FrameworkElement)childElement).IsVisible)))
                    return childElement;

                // Recurse the children elements.
                ret = GetFirstFocusableChild(childObj);
                // If a focusable element has been located along the way, return it as newly found focusable element.
                if (ret != null)
                    return ret;
            }

            return null;
        }

        #endregion

        /// <summary>
        /// Lazy iterator: the null check and the child count run on the first MoveNext, not when
        /// the method is called.
        /// </summary>
        public static System.Collections.Generic.IEnumerable<DependencyObject> GetVisualChildren(this DependencyObject element)
        {
            if (element is null)
                throw new ArgumentNullException("element");
            var childrenCount = VisualTreeHelper.GetChildrenCount(element);
            for (int i = 0, loopTo = childrenCount - 1; i <= loopTo; i++)
                yield return VisualTreeHelper.GetChild(element, i);
        }

        /// <summary>
        /// Provides the visual ancestors of a DependencyObject.  This method will only iterate for as long as the consumer wants.
        /// This does search the VisualTree.  
        /// </summary>
        /// <param name="element">Child element</param>
        /// <returns>A list of parents of the child element</returns>
        public static System.Collections.Generic.IEnumerable<DependencyObject> GetVisualAncestors(this DependencyObject element)
        {
            if (element is null)
                throw new ArgumentNullException("element");
            // The yielded value is the new parent, so the start element is never returned and the
            // last item yielded is null, after which the loop ends.
            while (element != null)
                yield return element = VisualTreeHelper.GetParent(element);
        }

        /// <summary>
        /// Given a parent element, this function will return a list of all of theie FrameworkElement children.  The list is structured
        /// in a top down fasion.
        /// </summary>
        /// <param name="parent">the parent</param>
        /// <returns>a list of FrameworkElements</returns>
        public static System.Collections.Generic.IEnumerable<FrameworkElement> GetLogicalDescendents(this FrameworkElement parent)
        {
            // The predicate always returns true, so nothing is pruned and the parent itself is the
            // first item returned.
            return TraverseBreadthFirst(
                parent,
                node => GetLogicalChildren(node),
                node => true
                );
        }
        /// <summary>
        /// very useful method to find children and decendant objects
        /// </summary>
        /// <typeparam name="T">the type you are looking for</typeparam>
        /// <param name="initialNode">where to start looking</param>
        /// <param name="getChildNodes">the ability to control child node determination</param>
        /// <param name="traversePredicate">a condition to evaluate to stop evaluating children</param>
        /// <returns>a linq enabled queried list of objects.</returns>
        internal static System.Collections.Generic.IEnumerable<T> TraverseBreadthFirst<T>(T initialNode, Func<T, System.Collections.Generic.IEnumerable<T>> getChildNodes, Func<T, bool> traversePredicate)
        {
            var queue = new System.Collections.Generic.Queue<T>();
            queue.Enqueue(initialNode);

            while (queue.Count > 0)
            {
                var node = queue.Dequeue();
                // When the predicate fails for a node, that node's whole subtree is skipped, not
                // just the node itself.
                if (traversePredicate(node))
                {
                    yield return node;
                    foreach (var child in getChildNodes(node))
                        queue.Enqueue(child);
                }
            }
        }

        /// <summary>
        /// function that searches the logical tree to discover child elements
        /// </summary>
        /// <param name="parent">where to look</param>
        /// <returns>all direct children of FrameworkElements in the logical tree</returns>
        public static System.Collections.Generic.IEnumerable<FrameworkElement> GetLogicalChildren(this FrameworkElement parent)
        {
            // A popup's child is not in the popup's visual tree, so it is returned explicitly.
            if (parent is System.Windows.Controls.Primitives.Popup popup && popup.Child is FrameworkElement popupChild)
            {
                yield return popupChild;
            }

            if (parent is System.Windows.Controls.ItemsControl ic2)
            {
                for (int i = 0; i < ic2.Items.Count; i++)
                {
                    // ContainerFromIndex returns null for items whose containers have not been
                    // generated, such as items virtualized out of view, so those items are left
                    // out.
                    DependencyObject? container = ic2.ItemContainerGenerator.ContainerFromIndex(i);
                    if (container is FrameworkElement c)
                        yield return c;
                }
            }
            // Goes down the visual tree until it reaches elements whose logical parent is this
            // parent, or a UserControl, and does not go below them. Elements found here may repeat
            // ones already returned as popup child or item containers.
            var queue = new System.Collections.Generic.Queue<FrameworkElement>(TreeHelper.GetVisualChildren(parent).OfType<FrameworkElement>());

            while (queue.Count > 0)
            {
                var item = queue.Dequeue();
                if (item.Parent == parent || item is System.Windows.Controls.UserControl)
                    yield return item;
                else
                {
                    foreach (var child in TreeHelper.GetVisualChildren(item).OfType<FrameworkElement>())
                        queue.Enqueue(child);
                }
            }
        }

        public static Visual? GetVisualRoot(this DependencyObject d)
        {
            if (d is Visual)
            {
                // FromVisual is null when the visual is not connected to a presentation source,
                // for example before it is shown, so null is returned then.
                var source = PresentationSource.FromVisual((Visual)d);
                if (source != null)
                    return source.RootVisual;
            }
            else if (d is FrameworkContentElement fce)
                return GetVisualRoot(fce.Parent);

            return null;
        }
    }
}
