/*
 * Shows one UIElement of type T above an adorned element, sized to that element's desired size and
 * shifted by a left/top offset. The element set as Child becomes the adorner's only visual child,
 * which WPF reads through VisualChildrenCount and GetVisualChild. A change of offset asks the
 * enclosing AdornerLayer to update, and the layer then calls GetDesiredTransform, which adds the
 * translation.
 */
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls {
    public class UIElementAdorner<T> : Adorner where T : UIElement {
        /// <summary>
        /// Holds at most the current Child, so VisualChildrenCount is zero or one.
        /// </summary>
        private readonly VisualCollection _Children;
        private T _Child;
        private double _OffsetLeft;
        private double _OffsetTop;

        public UIElementAdorner(UIElement adornedElement) : base(adornedElement) {
            _Children = new VisualCollection(this);
        }

        protected override int VisualChildrenCount {
            get { return _Children.Count; }
        }

        public T Child {
            get { return _Child; }
            set {
                if (!Equals(value, _Child)) {
                    if (_Child != null && _Children.Contains(_Child)) {
                        _Children.Remove(_Child);
                    }
                    _Child = value;
                    if (_Child != null) {
                        // A visual can have only one parent, and VisualCollection.Add throws if it
                        // already has one, so the element is first taken out of another adorner of
                        // this type.
                        if (VisualTreeHelper.GetParent(_Child) is UIElementAdorner<T> parentAdorner) {
                            parentAdorner._Children.Remove(_Child);
                        }
                        if (!_Children.Contains(_Child)) {
                            _Children.Add(_Child);
                        }
                    }
                }
            }
        }

        public double OffsetLeft {
            get { return _OffsetLeft; }
            set {
                if (_OffsetLeft != value) {
                    _OffsetLeft = value;
                    UpdateLocation();
                }
            }
        }

        public double OffsetTop {
            get { return _OffsetTop; }
            set {
                if (_OffsetTop != value) {
                    _OffsetTop = value;
                    UpdateLocation();
                }
            }
        }

        public void SetOffset(double left, double top) {
            // Changes both offsets with a single layout update instead of two.
            if (_OffsetLeft != left || _OffsetTop != top) {
                _OffsetLeft = left;
                _OffsetTop = top;
                UpdateLocation();
            }
        }

        protected override Visual GetVisualChild(int index) {
            return _Children[index];
        }

        public override GeneralTransform GetDesiredTransform(GeneralTransform transform) {
            var result = new GeneralTransformGroup();
            result.Children.Add(base.GetDesiredTransform(transform));
            // Applied after the adorned element's transform, so offsets of (10, 5) move the child
            // 10 right and 5 down from where it would otherwise appear.
            result.Children.Add(new TranslateTransform(_OffsetLeft, _OffsetTop));
            return result;
        }

        protected override Size MeasureOverride(Size constraint) {
            if (Child == null) {
                return base.MeasureOverride(constraint);
            }
            // The adorner takes the child's desired size, not the adorned element's size.
            Child.Measure(constraint);
            return Child.DesiredSize;
        }

        protected override Size ArrangeOverride(Size finalSize) {
            if (Child == null) {
                return base.ArrangeOverride(finalSize);
            }
            // The child fills the adorner from its origin; its position comes only from the
            // transform.
            Child.Arrange(new Rect(finalSize));
            return finalSize;
        }

        private void UpdateLocation() {
            // Before the adorner is in a layer, the stored offsets are simply read later by
            // GetDesiredTransform.
            if (Parent is AdornerLayer parent) {
                parent.Update(AdornedElement);
            }
        }
    }
}
