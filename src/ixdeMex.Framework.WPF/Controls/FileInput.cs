/*
 * Holds a chosen file path. A click opens an open-file dialog filtered by Filter and stores the
 * chosen name in File, and the clear command sets File to null. Every change of File goes through
 * OnFolderChanged, which sets the read-only HasFile and raises FileUpdated with the new path. The
 * click and clear handlers are overrides of the base class.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
namespace ixdeMex.Framework.WPF.Controls
{

	public class FileInput : FileInputBase
	{


		public FileInput() : base()
		{
		}

		public delegate void FileUpdatedEventHandler(object sender, FileUpdatedEventArgs e);

		private FileUpdatedEventHandler FileUpdatedEvent;

		public event FileUpdatedEventHandler FileUpdated
		{
			// Each accessor retries CompareExchange until the field still holds the delegate it
			// combined from, so concurrent adds and removes do not overwrite each other.
			add
			{
				FileUpdatedEventHandler handler = FileUpdatedEvent;
				FileUpdatedEventHandler registeredHandler;
				do
				{
					registeredHandler = handler;
					FileUpdatedEventHandler newHandler = (FileUpdatedEventHandler)Delegate.Combine(registeredHandler, value);
					handler = System.Threading.Interlocked.CompareExchange(ref FileUpdatedEvent, newHandler, registeredHandler);
				}

				while (!ReferenceEquals(handler, registeredHandler));
			}

			remove
			{
				FileUpdatedEventHandler handler = FileUpdatedEvent;
				FileUpdatedEventHandler registeredHandler;
				do
				{
					registeredHandler = handler;
					FileUpdatedEventHandler newHandler = (FileUpdatedEventHandler)Delegate.Remove(registeredHandler, value);
					handler = System.Threading.Interlocked.CompareExchange(ref FileUpdatedEvent, newHandler, registeredHandler);
				}

				while (!ReferenceEquals(handler, registeredHandler));
			}
		}

		static FileInput()
		{
			FilterProperty = DependencyProperty.Register("Filter", typeof(string), typeof(FileInput), new FrameworkPropertyMetadata(null));
			// File binds two-way by default and updates its source on every change. Its change
			// callback passes the old and new values to OnFolderChanged.
			FileProperty = DependencyProperty.Register("File", typeof(string), typeof(FileInput), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((FileInput)d).OnFolderChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue))) { DefaultUpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged });
			// HasFile is read-only to outside code; only holders of HasFilePropertyKey can set it.
			HasFilePropertyKey = DependencyProperty.RegisterReadOnly("HasFile", typeof(bool), typeof(FileInput), new PropertyMetadata(false));
			HasFileProperty = HasFilePropertyKey.DependencyProperty;
			DefaultStyleKeyProperty.OverrideMetadata(typeof(FileInput), new FrameworkPropertyMetadata(typeof(FileInput)));
		}

		public static readonly DependencyProperty FilterProperty;

		public string Filter
		{
			get
			{
				return Conversions.ToString(GetValue(FilterProperty));
			}
			set
			{
				SetValue(FilterProperty, value);
			}
		}

		public static readonly DependencyProperty FileProperty;

		public string File
		{
			get
			{
				return Conversions.ToString(GetValue(FileProperty));
			}
			set
			{
				SetValue(FileProperty, value);
			}
		}

		private void OnFolderChanged(string oldValue, string newValue)
		{
			HasFile = !string.IsNullOrEmpty(newValue);
			// Copying the delegate first means that a handler removed on another thread cannot
			// turn it null between the check and the call.
			FileUpdatedEventHandler updatedEvent = FileUpdatedEvent;
			if (updatedEvent is object)
			{
				updatedEvent(this, new FileUpdatedEventArgs(newValue));
			}
		}

		private static readonly DependencyPropertyKey HasFilePropertyKey;

		public static readonly DependencyProperty HasFileProperty;

		public bool HasFile
		{
			get
			{
				return Conversions.ToBoolean(GetValue(HasFileProperty));
			}
			protected set
			{
				SetValue(HasFilePropertyKey, value);
			}
		}

		protected override void OnClick()
		{
			var dlg = new OpenFileDialog();
			dlg.Filter = Filter;
			bool? result = dlg.ShowDialog();
			// A cancelled dialog returns false or null, and both read as false here, so File stays
			// unchanged. base.OnClick runs either way.
			if (result.GetValueOrDefault())
			{
				File = dlg.FileName;
			}

			base.OnClick();
		}

		protected override void Clear_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			File = null;
		}
	}

	/// <summary>
	/// Carries the new File value, which is null after a clear.
	/// </summary>
	public class FileUpdatedEventArgs : System.EventArgs
	{

		private string _FileName;

		public FileUpdatedEventArgs(string fileName)
		{
			_FileName = fileName;
		}

		public string FileName
		{
			get
			{
				return _FileName;
			}
		}
	}
}
