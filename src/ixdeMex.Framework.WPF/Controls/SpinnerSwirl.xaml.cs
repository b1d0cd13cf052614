/*
 * Starts a storyboard resource on the control's canvas whenever the control becomes visible and
 * removes it when the control is hidden, so the animation runs only while the spinner is shown.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Controls
{
    public partial class SpinnerSwirl : UserControl
    {
        protected readonly string _StoryboardResourceName = "spinner";

        public SpinnerSwirl()
        {
            InitializeComponent();

            IsVisibleChanged += OnVisibleChanged;
        }

        protected void OnVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (this.IsVisible)
            {
                StartAnimation();
            }
            else
            {
                StopAnimation();
            }
        }

        protected void StartAnimation()
        {
            Storyboard s = (Storyboard)FindResource(_StoryboardResourceName);
            // Passing true makes the storyboard controllable, which StopAnimation needs so that
            // Remove on the same canvas can stop it.
            s.Begin(canvas, true);
        }

        protected void StopAnimation()
        {
            Storyboard s = (Storyboard)FindResource(_StoryboardResourceName);
            s.Remove(canvas);
        }
    }
}
