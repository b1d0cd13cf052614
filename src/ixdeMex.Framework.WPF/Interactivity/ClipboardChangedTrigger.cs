/*
 * Runs its actions each time the Paste command raises CanExecuteChanged, subscribing when attached
 * and unsubscribing when detaching; the actions always receive a null parameter.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity {
  public class ClipboardChangedTrigger : TriggerBase<FrameworkElement> {
    public ClipboardChangedTrigger() {
    }

    protected override void OnAttached() {
      ApplicationCommands.Paste.CanExecuteChanged += OnPasteCanExecuteChanged;
    }

    protected override void OnDetaching() {
      ApplicationCommands.Paste.CanExecuteChanged -= OnPasteCanExecuteChanged;
    }

    private void OnPasteCanExecuteChanged(object sender, EventArgs e) {
      InvokeActions(null);
    }
  }
}
