/*
 * A drop-down button whose template's PART_Button clicks are re-raised as this control's own
 * bubbling Click event. It also acts as an ICommandSource: setting Command subscribes weakly to
 * the command's CanExecuteChanged, and each notification recomputes a private CanExecute flag.
 * That flag is folded into IsEnabledCore, and every change to it coerces IsEnabled, so a command
 * that cannot execute disables the whole control.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using ixdeMex.Framework.WPF.Controls.Helpers;

namespace ixdeMex.Framework.WPF.Controls
{
    [TemplatePart(Name = "PART_Button", Type = typeof(System.Windows.Controls.Button))]
    public class SplitButton
        : DropDownButton, ICommandSource
    {
        #region Constructors

        public SplitButton()
            : base()
        {
            // Starts true so the control is enabled before any command is set; the field's default
            // of false would make IsEnabledCore report false.
            _CanExecute = true;
        }

        static SplitButton()
        {
            ClickEvent =
                EventManager.RegisterRoutedEvent("Click", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(SplitButton));

            // Shares ButtonBase's Command identifier but supplies metadata whose callback passes
            // the old and new command to OnCommandChanged, which does the hooking.
            CommandProperty =
                ButtonBase.CommandProperty.AddOwner(typeof(SplitButton), new FrameworkPropertyMetadata(null, delegate(DependencyObject d, DependencyPropertyChangedEventArgs e) { ((SplitButton)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue); }));

            CommandParameterProperty =
                ButtonBase.CommandParameterProperty.AddOwner(typeof(SplitButton));

            CommandTargetProperty =
                ButtonBase.CommandTargetProperty.AddOwner(typeof(SplitButton));

            // IsDefault and IsCancel are plain flags registered here with false defaults; no code
            // in this class acts on them.
            IsDefaultProperty =
                DependencyProperty.Register("IsDefault", typeof(bool), typeof(SplitButton), new FrameworkPropertyMetadata(false));

            IsCancelProperty =
                DependencyProperty.Register("IsCancel", typeof(bool), typeof(SplitButton), new FrameworkPropertyMetadata(false));

            IsBusyProperty =
                Button.IsBusyProperty.AddOwner(typeof(SplitButton));

            ButtonStyleProperty =
                DependencyProperty.Register(nameof(ButtonStyle), typeof(Style), typeof(SplitButton), new FrameworkPropertyMetadata((PropertyChangedCallback)null));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(SplitButton), new FrameworkPropertyMetadata(typeof(SplitButton)));
        }

        #endregion

        #region Properties

        /// <summary>
        /// WPF consults IsEnabledCore when coercing IsEnabled; combining it with CanExecute keeps
        /// the control disabled while the command cannot run, even if the parent is enabled.
        /// </summary>
        protected override bool IsEnabledCore
        {
            get { return base.IsEnabledCore && this.CanExecute; }
        }

        private bool CanExecute
        {
            get { return _CanExecute; }

            set
            {
                // Coercion runs only on a real change; CoerceValue makes WPF re-read
                // IsEnabledCore, which is how a new CanExecute value reaches IsEnabled.
                if (value != this.CanExecute)
                {
                    _CanExecute = value;
                    this.CoerceValue(IsEnabledProperty);
                }
            }
        }

        #endregion

        #region Events

        public event RoutedEventHandler Click
        {
            add { AddHandler(ClickEvent, value); }
            remove { RemoveHandler(ClickEvent, value); }
        }
        /// <summary>
        /// Registered with bubbling routing, so handlers on ancestors also receive the split
        /// button's Click.
        /// </summary>
        public static readonly RoutedEvent ClickEvent;

        #endregion

        #region Command

        public static readonly DependencyProperty CommandProperty;

        [Bindable(true), Category("Action"), Localizability(LocalizationCategory.NeverLocalize)]
        public ICommand Command { get { return (ICommand)GetValue(CommandProperty); } set { SetValue(CommandProperty, value); } }

        ICommand ICommandSource.Command => this.Command;

        private void OnCommandChanged(ICommand oldCommand, ICommand newCommand)
        {
            // The old command is released before the new one is hooked. Both steps call
            // UpdateCanExecute, and because the property already holds the new value, the final
            // state reflects it: clearing Command to null leaves CanExecute true.
            if (oldCommand != null)
                this.UnhookCommand(oldCommand);
            if (newCommand != null)
                this.HookCommand(newCommand);
        }

        #endregion

        #region CommandParameter

        public static readonly DependencyProperty CommandParameterProperty;

        [Bindable(true), Category("Action"), Localizability(LocalizationCategory.NeverLocalize)]
        public object CommandParameter { get { return GetValue(CommandParameterProperty); } set { SetValue(CommandParameterProperty, value); } }

        object ICommandSource.CommandParameter => this.CommandParameter;

        #endregion

        #region CommandTarget

        public static readonly DependencyProperty CommandTargetProperty;

        [Bindable(true), Category("Action")]
        public IInputElement CommandTarget { get { return (IInputElement)GetValue(CommandTargetProperty); } set { SetValue(CommandTargetProperty, value); } }

        IInputElement ICommandSource.CommandTarget => this.CommandTarget;

        #endregion

        #region IsDefault

        public static readonly DependencyProperty IsDefaultProperty;

        public bool IsDefault { get { return (bool)GetValue(IsDefaultProperty); } set { SetValue(IsDefaultProperty, value); } }

        #endregion

        #region IsCancel

        public static readonly DependencyProperty IsCancelProperty;

        public bool IsCancel { get { return (bool)GetValue(IsCancelProperty); } set { SetValue(IsCancelProperty, value); } }

        #endregion

        #region IsBusy

        public static readonly DependencyProperty IsBusyProperty;

        public bool IsBusy { get { return (bool)GetValue(IsBusyProperty); } set { SetValue(IsBusyProperty, value); } }

        #endregion

        #region ButtonStyle

        public static readonly DependencyProperty ButtonStyleProperty;

        public Style ButtonStyle
        {
            get { return (Style)GetValue(ButtonStyleProperty); }
            set { SetValue(ButtonStyleProperty, value); }
        }

        #endregion

        #region Overrides

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Detaching from the previous template's button keeps a reapplied template from
            // leaving a handler on the old button.
            if (_Button != null)
                _Button.Click -= this.OnClick;

            // If the template has no PART_Button, or it is not a Button, _Button stays null and
            // clicks are not forwarded.
            _Button = this.GetTemplateChild("PART_Button") as System.Windows.Controls.Button;

            if (_Button != null)
                _Button.Click += this.OnClick;
        }

        #endregion

        #region Helpers

        private void OnClick(object sender, RoutedEventArgs e)
        {
            // The new event names this SplitButton as its source, so Click handlers see the split
            // button rather than the inner part.
            var eventArgs = new RoutedEventArgs(ClickEvent, this);
            this.RaiseEvent(eventArgs);
        }

        private void UnhookCommand(ICommand command)
        {
            // The weak event manager keeps the command's event from holding this control alive, so
            // no strong reference has to be released later.
            CanExecuteChangedEventManager.RemoveHandler(command, this.OnCanExecuteChanged);
            this.UpdateCanExecute();
        }

        private void HookCommand(ICommand command)
        {
            CanExecuteChangedEventManager.AddHandler(command, this.OnCanExecuteChanged);
            this.UpdateCanExecute();
        }

        private void OnCanExecuteChanged(object sender, EventArgs e)
        {
            this.UpdateCanExecute();
        }

        private void UpdateCanExecute()
        {
            // With a command, CommandHelper.CanExecuteCommandSource decides, using this control as
            // the source; without one, the control counts as executable.
            if (this.Command != null)
                this.CanExecute = CommandHelper.CanExecuteCommandSource(this);
            else
                this.CanExecute = true;
        }

        #endregion

        #region Member Variables

        /// <summary>
        /// The template's main button part, tracked so that its Click handler can be removed when
        /// the template changes.
        /// </summary>
        private System.Windows.Controls.Button _Button;
        private bool _CanExecute;

        #endregion
    }
}
