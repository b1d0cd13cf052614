/*
 * Lets a WPF element accept drops and forward them to a bound command. Attaching hooks the
 * element's preview drag events and sets AllowDrop from IsEnabled. Drag-over asks CanExecute
 * whether to show no drop effect, and drop calls ExecuteCommand. A set CommandParameter is passed
 * as it is; otherwise the payload comes from the dropped data, either an object stored under the
 * DragBehavior type key or a file list. Setting Command records its generic argument type when it
 * has one, and that type decides which payloads are accepted and whether files go out as an array
 * or as one path.
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Utilities;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class DropBehavior : Behavior<FrameworkElement>
    {

        #region IsEnabled CLR与¤

        /// <summary>
        /// Defaults to true. Any change pushes the new value to the element's AllowDrop at once,
        /// and UpdateAllowDrop does nothing while no element is attached.
        /// </summary>
        public static readonly DependencyProperty IsEnabledProperty = DependencyProperty.Register("IsEnabled", typeof(bool), typeof(DropBehavior), new PropertyMetadata(true, new PropertyChangedCallback((d, e) =>
        {
            ((DropBehavior)d).UpdateAllowDrop();
        })));

        /// <summary>
        /// ドロップ受付の有効可否を指定します。
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return Conversions.ToBoolean(this.GetValue(IsEnabledProperty));
            }
            set
            {
                this.SetValue(IsEnabledProperty, value);
            }
        }
        #endregion

        #region Command CLR与¤

        /// <summary>
        /// Each change goes through OnCommandChanged, so the cached parameter type follows the
        /// current command.
        /// </summary>
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(DropBehavior), new PropertyMetadata(null, new PropertyChangedCallback((d, e) =>
        {
            ((DropBehavior)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue);
        })));

        protected virtual void OnCommandChanged(ICommand oldValue, ICommand newValue)
        {
            var icommand = typeof(ICommand<>);
            // The check uses the runtime type of the command object, not the declared ICommand
            // type. A null or non-generic command clears the cache, and a cleared cache later
            // means any DragBehavior payload and any file list are accepted.
            if (newValue != null && newValue.GetType().IsAssignableToGenericType(icommand))
            {
                _RequiredCommandParameterType = newValue.GetType().GetGenericParameterType(icommand);
            }
            else
            {
                _RequiredCommandParameterType = null;
            }

        }

        /// <summary>
        /// ドロップ時に顯잕するコマンドを取得または設定します。
        /// </summary>
        public ICommand Command
        {
            get
            {
                return (ICommand)this.GetValue(CommandProperty);
            }
            set
            {
                this.SetValue(CommandProperty, value);
            }
        }
        #endregion

        #region CommandParameter CLR与¤

        /// <summary>
        /// This has no change callback because the value is read fresh at every drag-over and drop.
        /// A non-null value replaces the dropped data entirely.
        /// </summary>
        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(DropBehavior), new PropertyMetadata(null));


        /// <summary>
        /// ドロップ時に顯잕するコマンドに渡すパラメーターを取得または設定します。
        /// </summary>
        public object CommandParameter
        {
            get
            {
                return this.GetValue(CommandParameterProperty);
            }
            set
            {
                this.SetValue(CommandParameterProperty, value);
            }
        }
        #endregion

        protected override void OnAttached()
        {
            base.OnAttached();

            // Preview events tunnel, so this element sees the drag before its children do. Each
            // handler marks the event handled, which keeps the matching bubbling drag handlers
            // from running unless they are registered for handled events.
            this.AssociatedObject.PreviewDragEnter += AssociatedObject_PreviewDragEnter;
            this.AssociatedObject.PreviewDragOver += AssociatedObject_PreviewDragOver;
            this.AssociatedObject.PreviewDragLeave += AssociatedObject_PreviewDragLeave;
            this.AssociatedObject.PreviewDrop += AssociatedObject_PreviewDrop;

            // Applies IsEnabled now, because a value set before attachment found no element to
            // update.
            UpdateAllowDrop();
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();

            // Unsubscribing mirrors OnAttached. AllowDrop keeps whatever value it last had.
            this.AssociatedObject.PreviewDragEnter -= AssociatedObject_PreviewDragEnter;
            this.AssociatedObject.PreviewDragOver -= AssociatedObject_PreviewDragOver;
            this.AssociatedObject.PreviewDragLeave -= AssociatedObject_PreviewDragLeave;
            this.AssociatedObject.PreviewDrop -= AssociatedObject_PreviewDrop;
        }


        private void AssociatedObject_PreviewDrop(object sender, DragEventArgs e)
        {
            Point point;

            point = e.GetPosition(AssociatedObject);

            // ExecuteCommand does not call CanExecute itself. The drag-over effects are the only
            // check before a drop.
            ExecuteCommand(e);
            e.Handled = true;
        }
        private void AssociatedObject_PreviewDragLeave(object sender, DragEventArgs e)
        {
            e.Handled = true;
        }

        private void AssociatedObject_PreviewDragOver(object sender, DragEventArgs e)
        {
            // Effects is only cleared, never set. When the drop is acceptable, the effects chosen
            // by the drag source stay as they are.
            if (!CanExecute(e))
            {
                e.Effects = DragDropEffects.None;
            }

            e.Handled = true;
        }

        private void AssociatedObject_PreviewDragEnter(object sender, DragEventArgs e)
        {
            e.Handled = true;
        }

        private void UpdateAllowDrop()
        {
            if (!(this.AssociatedObject is null))
            {
                this.AssociatedObject.AllowDrop = this.IsEnabled;
            }
        }

        /// <summary>
        /// 有効なドロップか判定します。
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        private bool CanExecute(DragEventArgs e)
        {
            // The checks run in a fixed order. No command rejects the drop, and an explicit
            // parameter defers to the command's CanExecute. After that, data stored under the
            // DragBehavior type wins over a file list, and any other format is refused. For
            // example, dropping files while CommandParameter is set asks
            // Command.CanExecute(CommandParameter) and ignores the files.
            if (Command is null)
            {
                return false;
            }
            else if (!(CommandParameter is null))
            {
                return Command.CanExecute(CommandParameter);
            }
            else
            {
                if (e.Data.GetDataPresent(typeof(DragBehavior)))
                {
                    return CanExecuteDragBehavior(e);
                }
                else if (e.Data.GetDataPresent(DataFormats.FileDrop))
                {
                    return CanExecuteFileDrop(e);
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// ドロップ時に顯잕するコマンドの引数の型を取得します。
        /// </summary>
        private Type _RequiredCommandParameterType;


        /// <summary>
        /// コマンドを顯잕します。
        /// </summary>
        /// <param name="e"></param>
        private void ExecuteCommand(DragEventArgs e)
        {
            // Uses the same branch order as CanExecute, so the payload sent here is the one
            // drag-over judged. Data in any other format runs nothing.
            if (Command != null)
            {
                if (CommandParameter != null)
                {
                    Command.Execute(CommandParameter);
                }
                else
                {
                    if (e.Data.GetDataPresent(typeof(DragBehavior)))
                    {
                        ExecuteDragBehavior(e);
                    }
                    else if (e.Data.GetDataPresent(DataFormats.FileDrop))
                    {
                        ExecuteFileDrop(e);
                    }
                }
            }
        }



        /// <summary>
        /// DragBehavior型のドラッグが可能な場合にTrueを返します。
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        private bool CanExecuteDragBehavior(DragEventArgs e)
        {
            // With no recorded type, any payload passes. Otherwise the stored object must be
            // assignable to that type, so an ICommand<string> rejects a dragged int, and a null
            // payload is rejected.
            if (_RequiredCommandParameterType is null)
            {
                return true;
            }
            else
            {
                var data = e.Data.GetData(typeof(DragBehavior));
                return data is null ? false : _RequiredCommandParameterType.IsAssignableFrom(data.GetType());
            }
        }

        /// <summary>
        /// DragBehavior型のドロップをコマンドに渡して実行します。
        /// </summary>
        /// <param name="e"></param>
        private void ExecuteDragBehavior(DragEventArgs e)
        {
            object data = e.Data.GetData(typeof(DragBehavior));
            Command.Execute(data);
        }

        /// <summary>
        /// ファイルドロップが可能な場合にTrueを返します。
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        private bool CanExecuteFileDrop(DragEventArgs e)
        {
            // Matching is by equality, not assignability. Only no recorded type, exactly string,
            // or exactly string[] is accepted, so a command typed on object or IEnumerable<string>
            // is refused.
            if (_RequiredCommandParameterType is null)
            {
                return true;
            }
            else if (_RequiredCommandParameterType == typeof(string))
            {
                return true;
            }
            else if (_RequiredCommandParameterType == typeof(string[]))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// ファイルドロップをコマンドに渡して実行します。
        /// </summary>
        /// <param name="e"></param>
        private void ExecuteFileDrop(DragEventArgs e)
        {
            string[] files = (string[])e.Data.GetData(DataFormats.FileDrop);

            // For a string-typed command only the first path is passed: dropping a.txt and b.txt
            // sends "a.txt". FirstOrDefault sends null for an empty list.
            if (_RequiredCommandParameterType is null || _RequiredCommandParameterType == typeof(string[]))
            {
                Command.Execute(files);
            }
            else
            {
                Command.Execute(files.FirstOrDefault());
            }
        }
    }
}
