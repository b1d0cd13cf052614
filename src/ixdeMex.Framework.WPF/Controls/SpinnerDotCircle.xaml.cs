/*
 * Ties the animation of the canvas to the control's visibility: when IsVisible turns true, the
 * storyboard under the fixed resource key starts, and when it turns false, its clocks are removed,
 * so a hidden spinner keeps no animation running.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Interaktionslogik für SpinnerDotCircle.xaml
    /// </summary>
    [DesignerGenerated()]
    public partial class SpinnerDotCircle : System.Windows.Controls.UserControl
    {
        public SpinnerDotCircle()
        {
            _StoryboardResourceName = "spinner";
            InitializeComponent();
            IsVisibleChanged += OnVisibleChanged;
        }

        protected readonly string _StoryboardResourceName;

        protected void OnVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (IsVisible)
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
            // FindResource searches this control's resources and then its ancestors' resources,
            // and it throws if no resource has this key.
            var storyboard = (Storyboard)FindResource(_StoryboardResourceName);
            // Beginning the storyboard as controllable (true) is what lets Remove in StopAnimation
            // later clear this storyboard's clocks on canvas.
            storyboard.Begin(canvas, true);
        }

        protected void StopAnimation()
        {
            Storyboard storyboard = (Storyboard)FindResource(_StoryboardResourceName);
            storyboard.Remove(canvas);
        }
    }
}
