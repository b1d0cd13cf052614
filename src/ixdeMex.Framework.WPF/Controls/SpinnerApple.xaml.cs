/*
 * Runs the storyboard resource keyed "spinner" against the canvas element only while the control
 * is visible: each visibility change starts it or removes it, looking the storyboard up again each
 * time.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Controls
{
	public partial class SpinnerApple : UserControl
	{

		protected readonly string _StoryboardResourceName;

		public SpinnerApple()
		{

			// Default the ResourceStoryboardKey
			_StoryboardResourceName = "spinner";

			InitializeComponent();

			// Handle the IsVisibleChanged event
			IsVisibleChanged += new System.Windows.DependencyPropertyChangedEventHandler(OnVisibleChanged);

		}



		protected void OnVisibleChanged(object sender, System.Windows.DependencyPropertyChangedEventArgs e)
		{

			if (IsVisible == true)
			{
				StartAnimation();

			}
			else {
				StopAnimation();
			}

		}

		protected void StartAnimation()
		{

			Storyboard myStoryboard = (Storyboard)FindResource(_StoryboardResourceName);

			// Passing true makes the storyboard controllable on canvas, which the Remove call in
			// StopAnimation relies on.
			myStoryboard.Begin(canvas, true);
		}

		protected void StopAnimation()
		{

			Storyboard myStoryboard = (Storyboard)FindResource(_StoryboardResourceName);

			// Remove drops the animation clocks applied to canvas, so animated properties fall
			// back to their base values.
			myStoryboard.Remove(canvas);

		}


	}
}
