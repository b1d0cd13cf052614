/*
 * Attaches a routed clipboard command, supplied by the subclass constructor, to an element and
 * forwards it to a bindable ICommand with its CommandParameter. The CommandBinding is built once
 * in the constructor, added to the element's CommandBindings in OnAttached and removed in
 * OnDetaching. When the command fires on a RichTextBox, its selection is first turned into
 * plain-text offsets written to StartIndex and EndIndex. Both properties bind two-way by default,
 * so a view model can read the offsets while its command runs.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public abstract class ClipboardCommandBehaviorBase : Behavior<UIElement>
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(ClipboardCommandBehaviorBase), new FrameworkPropertyMetadata(null));
        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(ClipboardCommandBehaviorBase), new FrameworkPropertyMetadata(null));
        /// <summary>
        /// Offset of the selection start in the RichTextBox text. It is only written when the
        /// associated element is a RichTextBox.
        /// </summary>
        public static readonly DependencyProperty StartIndexProperty = DependencyProperty.Register("StartIndex", typeof(int), typeof(ClipboardCommandBehaviorBase), new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public static readonly DependencyProperty EndIndexProperty = DependencyProperty.Register("EndIndex", typeof(int), typeof(ClipboardCommandBehaviorBase), new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        private readonly CommandBinding _Binding;

        protected ClipboardCommandBehaviorBase(ICommand command)
        {
            _Binding = new CommandBinding(command, CommandExecuted, CommandCanExecute);
        }

        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        public object CommandParameter
        {
            get { return GetValue(CommandParameterProperty); }
            set { SetValue(CommandParameterProperty, value); }
        }

        public int StartIndex
        {
            get { return (int)GetValue(StartIndexProperty); }
            set { SetValue(StartIndexProperty, value); }
        }

        public int EndIndex
        {
            get { return (int)GetValue(EndIndexProperty); }
            set { SetValue(EndIndexProperty, value); }
        }

        protected override void OnAttached()
        {
            base.OnAttached();

            AssociatedObject.CommandBindings.Add(_Binding);
        }

        protected override void OnDetaching()
        {
            AssociatedObject.CommandBindings.Remove(_Binding);
            base.OnDetaching();
        }

        /// <summary>
        /// When Command is null, CanExecute is left at its default of false.
        /// </summary>
        protected virtual void CommandCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (Command != null)
            {
                e.CanExecute = Command.CanExecute(CommandParameter);
            }
        }

        protected virtual void CommandExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            // The offsets are filled in before ExecuteCommand so the bound command sees the
            // selection as it was at the gesture. Other element types keep whatever indices were
            // last set.
            if (AssociatedObject is RichTextBox)
            {
                UpdateFromUIElement((RichTextBox)AssociatedObject);
            }

            ExecuteCommand();
        }

        protected virtual void UpdateFromUIElement(RichTextBox rtb)
        {
            var start = rtb.Document.ContentStart;
            var selectionStart = rtb.Selection.Start;

            // Each offset is the text length from the document start to a selection edge, counted
            // as TextRange.Text renders it, including the line breaks it puts between paragraphs.
            // For example, selecting "world" in the single line "Hello world" gives StartIndex 6
            // and EndIndex 11.
            var startRange = new TextRange(start, selectionStart);
            StartIndex = startRange.Text.Length;

            var selectionEnd = rtb.Selection.End;

            var endRange = new TextRange(start, selectionEnd);
            EndIndex = endRange.Text.Length;
        }

        protected virtual void ExecuteCommand()
        {
            // CanExecute is checked again with the current parameter, so the command does not run
            // when it refuses that parameter.
            if ((Command != null) && Command.CanExecute(CommandParameter))
            {
                Command.Execute(CommandParameter);
            }
        }
    }
}
