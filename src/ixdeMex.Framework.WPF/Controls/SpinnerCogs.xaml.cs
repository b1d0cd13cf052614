/*
 * Plays the "spinner" storyboard on the canvas element whenever the control becomes visible and
 * removes it when hidden, with IsVisibleChanged driving both through one handler.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Controls
{
	public partial class SpinnerCogs : UserControl
	{

		protected readonly string _StoryboardResourceName;

		public SpinnerCogs()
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

			// FindResource throws if no "spinner" resource is found, and the cast throws if that
			// resource is not a Storyboard.
			Storyboard myStoryboard = (Storyboard)FindResource(_StoryboardResourceName);

			// Beginning with true makes the storyboard controllable, which lets StopAnimation
			// remove it later.
			myStoryboard.Begin(canvas, true);
		}

		protected void StopAnimation()
		{

			Storyboard myStoryboard = (Storyboard)FindResource(_StoryboardResourceName);

			myStoryboard.Remove(canvas);

		}


	}
}
