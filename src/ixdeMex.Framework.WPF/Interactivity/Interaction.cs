/*
 * Attached properties that copy the behaviors and triggers held in a template into the element's
 * System.Windows.Interactivity collections. Copying happens only in the change callbacks. Clearing
 * or replacing the value removes nothing that was added before.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
	public sealed class Interaction
	{
		private static DependencyProperty _BehaviorsProperty = DependencyProperty.RegisterAttached("Behaviors", typeof(BehaviorTemplate), typeof(Interaction), new FrameworkPropertyMetadata(null, new PropertyChangedCallback((d, e) =>
		{
			// This GetBehaviors belongs to the library's Interaction class, not this one. It
			// returns the element's live collection, and adding to that collection attaches each
			// behavior to d.
			BehaviorCollection behaviors = System.Windows.Interactivity.Interaction.GetBehaviors(d);
			var target = (BehaviorTemplate)e.NewValue;
			if(!(behaviors is null))
			{
				if(!(target is null))
				{
					foreach(var behavior in target)
					{
						// Skips behaviors already present, so setting the same template again adds
						// no duplicates.
						if(!behaviors.Contains(behavior))
						{
							behaviors.Add(behavior);
						}
					}
				}
			}



		})));

		public static DependencyProperty BehaviorsProperty => _BehaviorsProperty;

		public static BehaviorTemplate GetBehaviors(DependencyObject d)
		{
			return (BehaviorTemplate)d.GetValue(BehaviorsProperty);
		}

		public static void SetBehaviors(DependencyObject d, BehaviorTemplate value)
		{
			d.SetValue(BehaviorsProperty, value);
		}

		private static DependencyProperty _TriggersProperty = DependencyProperty.RegisterAttached("Triggers", typeof(TriggerTemplate), typeof(Interaction), new FrameworkPropertyMetadata(null, new PropertyChangedCallback((d, e) =>
		{
			System.Windows.Interactivity.TriggerCollection triggers = System.Windows.Interactivity.Interaction.GetTriggers(d);
			var target = (TriggerTemplate)e.NewValue;
			if(!(triggers is null))
			{
				if(!(target is null))
				{
					foreach(var trigger in target)
					{
						// Unlike behaviors, triggers are added without a presence check.
						triggers.Add(trigger);
					}
				}
			}
		})));

		public static DependencyProperty TriggersProperty => _TriggersProperty;

		public static TriggerTemplate GetTriggers(DependencyObject d)
		{
			return (TriggerTemplate)d.GetValue(TriggersProperty);
		}

		public static void SetTriggers(DependencyObject d, TriggerTemplate value)
		{
			d.SetValue(TriggersProperty, value);
		}
	}
}
