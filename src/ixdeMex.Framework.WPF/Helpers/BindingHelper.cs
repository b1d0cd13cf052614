using System;
using System.Collections;
using System.Collections.Specialized;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Helpers
{

    /// <summary>
    /// Helper methods for dealing with <see cref="Binding"/>.
    /// </summary>
    public sealed class BindingHelper
	{
        #region 'Fields

        private static OrderedDictionary _Replacements;

        #endregion
        #region 'Constructors

        static BindingHelper()
        {
            // The order is part of the contract: escaping runs front to back and unescaping back
            // to front. "&" comes first so the ampersands added by "&gt;" and "&slash;" are not
            // escaped again. "\" comes before "=", "," and "}" so the backslashes they add are not
            // doubled. "a,b" becomes "a\,b".
            var replacements = new OrderedDictionary();
            replacements.Add("&", "&amp;");
            replacements.Add(">", "&gt;");
            replacements.Add(@"\", @"\\");
            replacements.Add("/", "&slash;");
            replacements.Add("=", @"\=");
            replacements.Add(",", @"\,");
            replacements.Add("}", @"\}");

            _Replacements = replacements;
        }

        /// <summary>
        /// Static access only.
        /// </summary>
        private BindingHelper()
		{
		}

		#endregion

		#region 'Methods

        /// <summary>
        /// Escapes reserved characters within the binding path.
        /// </summary>
        public static string EscapeBindingPath(string path)
        {
            foreach (DictionaryEntry replacement in _Replacements)
            {
                path = path.Replace(Conversions.ToString(replacement.Key), Conversions.ToString(replacement.Value));
            }

            return path;
        }

        /// <summary>
        /// Unescapes reserved characters within the binding path.
        /// </summary>
        public static string UnescapeBindingPath(string path)
        {
            for (var i = _Replacements.Count - 1; i >= 0; i += -1)
            {
                var replacement = _Replacements.Cast<DictionaryEntry>().ElementAt(i);
                var key = Conversions.ToString(replacement.Key);
                var value = Conversions.ToString(replacement.Value);
                path = path.Replace(value, key);
            }
            return path;
        }

        /// <summary>
        /// Returns the path from the Binding.
        /// </summary>
        public static string GetPathFromBinding(Binding binding)
        {
            // XPath wins over Path. A null binding, or one without a path, gives null.
            return binding != null ? !string.IsNullOrEmpty(binding.XPath) ? binding.XPath : binding.Path != null ? binding.Path.Path : null : null;
        }

        /// <summary>
        /// Returns the property info from the binding path in the associated target type.
        /// </summary>
        public static PropertyInfo GetPropertyFromBinding(Type targetType, Binding binding)
        {
            // Walks a dotted path such as "Customer.Name" one public instance property at a time
            // and returns null at the first segment that does not resolve, indexers like
            // "Items[0]" included. The binding must have a path, since a null path cannot be
            // split.
            var bindingPath = GetPathFromBinding(binding);
            var properties = bindingPath.Split('.');
            System.Reflection.PropertyInfo properyInfo = null;
            foreach (var p in properties)
            {
                properyInfo = targetType.GetProperty(p, BindingFlags.Instance | BindingFlags.Public);
                if (properyInfo is null)
                {
                    break;
                }
                targetType = properyInfo.PropertyType;
            }
            return properyInfo;
        }

        /// <summary>
        /// Only an explicit OneWay mode counts, so Default returns false whatever the target
        /// property's default is. A PriorityBinding counts as one-way when any of its bindings is,
        /// and null gives false.
        /// </summary>
        public static bool IsOneWay(BindingBase bindingBase)
        {
            if (bindingBase is null)
            {
                return false;
            }
            var binding = bindingBase as Binding;
            if (binding != null)
            {
                return binding.Mode == BindingMode.OneWay;
            }

            var multiBinding = bindingBase as MultiBinding;
            if (multiBinding != null)
            {
                return multiBinding.Mode == BindingMode.OneWay;
            }

            var priorityBinding = bindingBase as PriorityBinding;
            if (priorityBinding != null)
            {
                var bindingCol = priorityBinding.Bindings;
                var loopTo = bindingCol.Count - 1;
                for (var i = 0; i <= loopTo; i++)
                {
                    if (IsOneWay(bindingCol[i]))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Simple method for setting a dependency property binding.
        /// </summary>
        public static void ApplyBinding(BindingBase binding, DependencyObject target, DependencyProperty property)
        {
            // A null binding removes any existing binding instead of throwing.
            if (binding != null)
            {
                BindingOperations.SetBinding(target, property, binding);
            }
            else
            {
                BindingOperations.ClearBinding(target, property);
            }
        }

        /// <summary>
        /// Equivalent of applying a binding to the <see cref="FrameworkElement.ToolTipProperty"/>, 
        /// however uses a <see cref="ToolTip"/> instance to properly support the 
        /// <see cref="BindingBase.StringFormat"/> property.
        ///  Bug: http://connect.microsoft.com/VisualStudio/feedback/details/515563/inconsistent-tooltip-behavior-between-contentproperty-and-element-tooltip-when-set-datacontext-and-contentstringformat
        /// </summary>
        public static void ApplyToolTipBinding(BindingBase binding, FrameworkElement target)
        {
            var toolTipProperty = FrameworkElement.ToolTipProperty;
            if (binding != null)
            {
                // Binding.StringFormat only applies when the target property is of type string,
                // and ToolTip is typed object, so the format moves to ContentStringFormat on a
                // ToolTip. Whitespace-only formats are treated as none.
                if (!string.IsNullOrWhiteSpace(binding.StringFormat))
                {
                    var toolTip = new ToolTip() { ContentStringFormat = binding.StringFormat };
                    BindingOperations.SetBinding(toolTip, ContentControl.ContentProperty, binding);
                    target.ToolTip = toolTip;
                }
                else
                {
                    BindingOperations.SetBinding(target, toolTipProperty, binding);
                }
            }
            else
            {
                BindingOperations.ClearBinding(target, toolTipProperty);
            }
        }

        #endregion

    }
}
