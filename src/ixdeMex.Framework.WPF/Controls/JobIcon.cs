/*
 * A lookless control holding two styleable values, Status (default Success) and Size (default
 * Small). It has no change callbacks, so it only stores them.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{




    public class JobIcon : Control
    {
        public static readonly DependencyProperty StatusProperty;
        public static readonly DependencyProperty SizeProperty;
        public JobIconStatus Status
        {
            get
            {
                return (JobIconStatus)GetValue(StatusProperty);
            }

            set
            {
                SetValue(StatusProperty, value);
            }
        }

        public JobIconSize Size
        {
            get
            {
                return (JobIconSize)GetValue(SizeProperty);
            }

            set
            {
                SetValue(SizeProperty, value);
            }
        }


        static JobIcon()
        {
            StatusProperty = DependencyProperty.Register(nameof(Status), typeof(JobIconStatus), typeof(JobIcon), new PropertyMetadata(JobIconStatus.Success));
            SizeProperty = DependencyProperty.Register(nameof(Size), typeof(JobIconSize), typeof(JobIcon), new PropertyMetadata(JobIconSize.Small));
            // Points style lookup at JobIcon, so a style keyed to this type is applied by default.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(JobIcon), new FrameworkPropertyMetadata(typeof(JobIcon)));
        }
    }
}
