/*
 * Fills a brush property of the attached element, chosen by name, with a VisualBrush of another
 * element, Source, cropped to the area the attached element covers over it. UpdateVisualBrush runs
 * on attach and whenever Source or TargetPropertyName changes. It resolves the property by
 * reflection, keeping the PropertyInfo until the name changes, then builds the brush and assigns
 * it. The viewbox is computed only during that update. Detaching writes null to the cached
 * property.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Reflection;
using System.Windows;
using System.Windows.Media;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class VisualBrushSourceBehavior : Behavior<FrameworkElement>
    {
        #region Source

        public static DependencyProperty SourceProperty = DependencyProperty.Register("Source", typeof(UIElement), typeof(VisualBrushSourceBehavior), new FrameworkPropertyMetadata((object)null, new PropertyChangedCallback((d, e) =>
        {
            ((VisualBrushSourceBehavior)d).OnSourceUpdated((UIElement)e.OldValue, (UIElement)e.NewValue);
        })));
        public UIElement Source
        {
            get
            {
                return (UIElement)GetValue(SourceProperty);
            }
            set
            {
                SetValue(SourceProperty, value);
            }
        }

        private void OnSourceUpdated(UIElement oldValue, UIElement newValue)
        {
            UpdateVisualBrush();
        }
        #endregion

        #region TargetPropertyName
        public static DependencyProperty TargetPropertyNameProperty = DependencyProperty.Register("TargetPropertyName", typeof(string), typeof(VisualBrushSourceBehavior), new FrameworkPropertyMetadata((object)null, new PropertyChangedCallback((d, e) =>
        {
            ((VisualBrushSourceBehavior)d).OnTargetPropertyNameUpdated((string)e.OldValue, (string)e.NewValue);
        })));
        public string TargetPropertyName
        {
            get
            {
                return (string)GetValue(TargetPropertyNameProperty);
            }
            set
            {
                SetValue(TargetPropertyNameProperty, value);
            }
        }

        private void OnTargetPropertyNameUpdated(string oldValue, string newValue)
        {
            UpdateVisualBrush();
        }
        #endregion

        /// <summary>
        /// The PropertyInfo found for TargetPropertyName on the element's runtime type. It stays
        /// null when the name is empty or no public property has that name.
        /// </summary>
        private PropertyInfo _CurrentTargetProperty;

        protected override void OnAttached()
        {
            base.OnAttached();
            UpdateVisualBrush();
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();
            SetCurrentTargetProperty(null);
        }

        private void UpdateVisualBrush()
        {
            if (AssociatedObject is null)
            {
                return;
            }

            // CompareString with false compares in binary mode, so the match is case-sensitive and
            // a null name counts as equal to an empty one. When the name changes, the old property
            // is set to null first so it does not keep the previous brush.
            if (_CurrentTargetProperty is null || Operators.CompareString(_CurrentTargetProperty.Name, TargetPropertyName, false) != 0)
            {
                SetCurrentTargetProperty(null);
                if (!string.IsNullOrEmpty(TargetPropertyName))
                {
                    _CurrentTargetProperty = AssociatedObject.GetType().GetProperty(TargetPropertyName);
                }
            }
            if (!(_CurrentTargetProperty is null))
            {

                VisualBrush visual = null;
                // With a null Source, the target property is set to null.
                if (Source != null)
                {
                    VisualBrush visual2 = new VisualBrush(Source);
                    // Stretch.None with an absolute viewbox keeps Source at its own scale, so the
                    // brush shows the part of Source lying under the attached element.
                    visual2.Stretch = Stretch.None;
                    visual2.ViewboxUnits = BrushMappingMode.Absolute;
                    visual2.Viewbox = GetTargetViewbox(Source);
                    visual = visual2;
                }

                SetCurrentTargetProperty(visual);
            }
        }

        private void SetCurrentTargetProperty(VisualBrush value)
        {
            PropertyInfo targetProperty = _CurrentTargetProperty;
            if (targetProperty is null)
            {
                return;
            }
            // Reflection SetValue throws when the property cannot hold a VisualBrush, such as a
            // property of type double.
            targetProperty.SetValue(AssociatedObject, value);
        }

        private Rect GetTargetViewbox(UIElement target)
        {
            // Gives the element's top-left corner in Source's coordinates. An element 100×50 in
            // size placed 30 right and 10 below Source's origin gives the viewbox (30, 10, 100,
            // 50). TranslatePoint throws when the two elements share no visual ancestor.
            Point point = AssociatedObject.TranslatePoint(new Point(0d, 0d), target);
            return new Rect(point.X, point.Y, AssociatedObject.ActualWidth, AssociatedObject.ActualHeight);
        }
    }
}
