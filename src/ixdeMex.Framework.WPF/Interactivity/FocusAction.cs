/*
 * Moves keyboard focus when the trigger fires, to the bound Target or, if Target is unset, to the
 * element the action is attached to.
 */
using ixdeMex.Framework.Core.Utilities;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <seealso cref="System.Windows.Interactivity.TriggerAction{System.Windows.UIElement}" />
    public class FocusAction : TriggerAction<UIElement>
    {
        public static readonly DependencyProperty TargetProperty =
            DependencyProperty.Register(nameof(Target), typeof(IInputElement), typeof(FocusAction), new PropertyMetadata(null));

        public IInputElement Target
        {
            get => (IInputElement)GetValue(TargetProperty);
            set => SetValue(TargetProperty, value);
        }

        protected override void Invoke(object parameter)
        {
            IInputElement target = this.Target;

            // UIElement implements IInputElement, so once attached this fallback always applies;
            // while detached, AssociatedObject is null and the test fails.
            if (target == null && AssociatedObject is IInputElement)
            {
                target = AssociatedObject;
            }

            Keyboard.Focus(target);
        }
    }
}
