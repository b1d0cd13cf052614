/*
 * Starts the storyboard stored under a fixed resource key on the canvas whenever the control
 * becomes visible, and removes it again when the control is hidden, driven by the IsVisibleChanged
 * handler attached in the constructor.
 */
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Interaktionslogik für SpinnerPiston.xaml
    /// </summary>
    [DesignerGenerated()]
    public partial class SpinnerPiston : System.Windows.Controls.UserControl
    {
        public SpinnerPiston()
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
            var storyboard = (Storyboard)FindResource(_StoryboardResourceName);
            storyboard.Begin(canvas, true);
        }

        protected void StopAnimation()
        {
            Storyboard storyboard = (Storyboard)FindResource(_StoryboardResourceName);
            // Remove only affects a storyboard that was begun as controllable on the same
            // containing object, which is why StartAnimation passes canvas and true to Begin.
            storyboard.Remove(canvas);
        }
    }
}
