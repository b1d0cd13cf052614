/*
 * A WPF Control that displays one NotificationMessage. Assigning Message copies its text, type and
 * details into read-only dependency properties that a template can bind to. The class registers
 * bindings for its own Close command and for ApplicationCommands.Copy: Close clears Message, and
 * Copy puts the text on the clipboard. Both are enabled only while a message is present. Releasing
 * the left mouse button raises a bubbling Click event and then runs the Command property with
 * CommandParameter.
 */
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.WPF.Controls.Helpers;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
  public class Notification : Control
  {
    public static readonly RoutedCommand CloseCommand;
    public static readonly RoutedEvent ClickEvent;
    public static readonly DependencyProperty MessageProperty;
    protected static readonly DependencyPropertyKey HasMessagePropertyKey;
    public static readonly DependencyProperty HasMessageProperty;
    protected static readonly DependencyPropertyKey MessageContentPropertyKey;
    public static readonly DependencyProperty MessageContentProperty;
    protected static readonly DependencyPropertyKey MessageTypePropertyKey;
    public static readonly DependencyProperty MessageTypeProperty;
    protected static readonly DependencyPropertyKey MessageDetailsPropertyKey;
    public static readonly DependencyProperty MessageDetailsProperty;
    public static readonly DependencyProperty ShowCopyButtonProperty;
    public static readonly DependencyProperty ShowCloseButtonProperty;
    public static readonly DependencyProperty CornerRadiusProperty;
    public static readonly DependencyProperty CommandProperty;
    public static readonly DependencyProperty CommandParameterProperty;

    /// <summary>
    /// Registers the dependency properties, the default style key, the two class command bindings
    /// and the Click event once for the type. Each handler casts the sender back to Notification
    /// and forwards to a protected virtual method, so subclasses can change the behaviour.
    /// </summary>
    static Notification()
    {
      Notification.CloseCommand = new RoutedCommand("Close", typeof (Notification));
      // Message binds two-way by default, so clearing it through Close can write null back to a
      // bound source. Its change callback keeps the derived read-only properties in step.
      Notification.MessageProperty = DependencyProperty.Register(nameof (Message), typeof (NotificationMessage), typeof (Notification), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback((d, e) => ((Notification) d).OnMessageChanged((NotificationMessage) e.OldValue, (NotificationMessage) e.NewValue))));
      Notification.HasMessagePropertyKey = DependencyProperty.RegisterReadOnly("HasMessage", typeof (bool), typeof (Notification), new FrameworkPropertyMetadata(false));
      Notification.HasMessageProperty = Notification.HasMessagePropertyKey.DependencyProperty;
      Notification.MessageContentPropertyKey = DependencyProperty.RegisterReadOnly("MessageContent", typeof (string), typeof (Notification), new FrameworkPropertyMetadata((PropertyChangedCallback) null));
      Notification.MessageContentProperty = Notification.MessageContentPropertyKey.DependencyProperty;
      Notification.MessageTypePropertyKey = DependencyProperty.RegisterReadOnly(nameof (MessageType), typeof (NotificationMessageType), typeof (Notification), new FrameworkPropertyMetadata(NotificationMessageType.Success));
      Notification.MessageTypeProperty = Notification.MessageTypePropertyKey.DependencyProperty;
      Notification.MessageDetailsPropertyKey = DependencyProperty.RegisterReadOnly(nameof (MessageDetails), typeof (string), typeof (Notification), new FrameworkPropertyMetadata((PropertyChangedCallback) null));
      Notification.MessageDetailsProperty = Notification.MessageDetailsPropertyKey.DependencyProperty;
      Notification.ShowCopyButtonProperty = DependencyProperty.Register(nameof (ShowCopyButton), typeof (bool), typeof (Notification), new FrameworkPropertyMetadata(true));
      Notification.ShowCloseButtonProperty = DependencyProperty.Register(nameof (ShowCloseButton), typeof (bool), typeof (Notification), new FrameworkPropertyMetadata(true));
      Notification.CornerRadiusProperty = DependencyProperty.Register(nameof (CornerRadius), typeof (CornerRadius), typeof (Notification), new FrameworkPropertyMetadata(new CornerRadius(0.0)));
      Notification.CommandProperty = DependencyProperty.Register(nameof (Command), typeof (ICommand), typeof (Notification), new FrameworkPropertyMetadata((PropertyChangedCallback) null));
      Notification.CommandParameterProperty = DependencyProperty.Register(nameof (CommandParameter), typeof (object), typeof (Notification), new FrameworkPropertyMetadata((PropertyChangedCallback) null));
      // Points the default style lookup at this type, so the control's template comes from a theme
      // style keyed by Notification.
      FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof (Notification), new FrameworkPropertyMetadata(typeof (Notification)));
      CommandManager.RegisterClassCommandBinding(typeof (Notification), new CommandBinding((ICommand) Notification.CloseCommand, new ExecutedRoutedEventHandler((s, e) => ((Notification) s).OnExecutedClose(e)), new CanExecuteRoutedEventHandler((s, e) => ((Notification) s).OnCanExecuteClose(e))));
      CommandManager.RegisterClassCommandBinding(typeof (Notification), new CommandBinding((ICommand) ApplicationCommands.Copy, new ExecutedRoutedEventHandler((s, e) => ((Notification) s).OnExecutedCopy(e)), new CanExecuteRoutedEventHandler((s, e) => ((Notification) s).OnCanExecuteCopy(e))));
      Notification.ClickEvent = EventManager.RegisterRoutedEvent("Click", RoutingStrategy.Bubble, typeof (RoutedEventHandler), typeof (Notification));
    }

    public NotificationMessage Message
    {
      get => (NotificationMessage) this.GetValue(Notification.MessageProperty);
      set => this.SetValue(Notification.MessageProperty, value);
    }

    /// <summary>
    /// A null message resets every derived value: HasMessage false, content and details null, and
    /// type Success, which is the registered default.
    /// </summary>
    private void OnMessageChanged(NotificationMessage oldValue, NotificationMessage newValue)
    {
      this.HasMessage = newValue != null;
      this.MessageContent = newValue != null ? newValue.Message : (string) null;
      this.MessageType = newValue != null ? newValue.Type : NotificationMessageType.Success;
      this.MessageDetails = newValue != null ? newValue.Details : (string) null;
      // Close and Copy are enabled based on HasMessage, so WPF is told to query CanExecute again
      // and buttons bound to them update.
      CommandManager.InvalidateRequerySuggested();
    }

    public bool HasMessage
    {
      get => Conversions.ToBoolean(this.GetValue(Notification.HasMessageProperty));
      protected set => this.SetValue(Notification.HasMessagePropertyKey, value);
    }

    public string MessageContent
    {
      get => Conversions.ToString(this.GetValue(Notification.MessageContentProperty));
      protected set => this.SetValue(Notification.MessageContentPropertyKey, value);
    }

    public NotificationMessageType MessageType
    {
      get => (NotificationMessageType) this.GetValue(Notification.MessageTypeProperty);
      protected set => this.SetValue(Notification.MessageTypePropertyKey, value);
    }

    public string MessageDetails
    {
      get => Conversions.ToString(this.GetValue(Notification.MessageDetailsProperty));
      protected set => this.SetValue(Notification.MessageDetailsPropertyKey, value);
    }

    public bool ShowCopyButton
    {
      get => Conversions.ToBoolean(this.GetValue(Notification.ShowCopyButtonProperty));
      set => this.SetValue(Notification.ShowCopyButtonProperty, value);
    }

    public bool ShowCloseButton
    {
      get => Conversions.ToBoolean(this.GetValue(Notification.ShowCloseButtonProperty));
      set => this.SetValue(Notification.ShowCloseButtonProperty, value);
    }

    public CornerRadius CornerRadius
    {
      get => (CornerRadius) this.GetValue(Notification.CornerRadiusProperty);
      set => this.SetValue(Notification.CornerRadiusProperty, value);
    }

    public ICommand Command
    {
      get => (ICommand) this.GetValue(Notification.CommandProperty);
      set => this.SetValue(Notification.CommandProperty, value);
    }

    public object CommandParameter
    {
      get => this.GetValue(Notification.CommandParameterProperty);
      set => this.SetValue(Notification.CommandParameterProperty, RuntimeHelpers.GetObjectValue(value));
    }

    /// <summary>
    /// Any left-button release over the control counts as a click. The Click event and Command run
    /// before the base handler.
    /// </summary>
    protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
    {
      this.OnClick();
      base.OnMouseLeftButtonUp(e);
    }

    /// <summary>
    /// The routed Click event is raised first, so handlers see it before the Command runs. The
    /// command is executed by CommandHelper with the current CommandParameter.
    /// </summary>
    protected virtual void OnClick()
    {
      RoutedEventArgs args = new RoutedEventArgs(Notification.ClickEvent, this);
      this.RaiseEvent(args);
      CommandHelper.ExecuteCommand(this, this.Command, RuntimeHelpers.GetObjectValue(this.CommandParameter));
    }

    /// <summary>
    /// Close is available only while a message is shown.
    /// </summary>
    protected virtual void OnCanExecuteClose(CanExecuteRoutedEventArgs e) => e.CanExecute = this.HasMessage;

    /// <summary>
    /// Clearing Message runs OnMessageChanged, which sets HasMessage to false and so disables Close
    /// and Copy.
    /// </summary>
    protected virtual void OnExecutedClose(ExecutedRoutedEventArgs e) => this.Message = (NotificationMessage) null;

    protected virtual void OnCanExecuteCopy(CanExecuteRoutedEventArgs e) => e.CanExecute = this.HasMessage;

    /// <summary>
    /// Copies the content and details, separated by CRLF, then trimmed. With content "Saved" and no
    /// details, the formatted text is "Saved" followed by CRLF, and trimming leaves "Saved". Any
    /// exception thrown while writing to the clipboard is caught and ignored, so the control's
    /// state does not change.
    /// </summary>
    protected virtual void OnExecutedCopy(ExecutedRoutedEventArgs e)
    {
      try
      {
        Clipboard.SetText(string.Format("{0}{1}{2}", this.MessageContent, "\r\n", this.MessageDetails).Trim());
      }
      catch (Exception)
      {
      }
    }

  }
}
