/*
 * Holds the description of one segment of a date/time text: its content, format string, read-only
 * flag, length, start position and which DateTimePart it is, as plain get/set properties.
 */
namespace ixdeMex.Framework.WPF.Controls
{
	internal class DateTimeInfo
	{

		#region Declarations

		private string _Content;
		public string Content {
			get {
				return _Content;
			}
			set {
				_Content = value;
			}
		}

		private string _Format;
		public string Format {
			get {
				return _Format;
			}
			set {
				_Format = value;
			}
		}

		private bool _IsReadOnly;
		public bool IsReadOnly {
			get {
				return _IsReadOnly;
			}
			set {
				_IsReadOnly = value;
			}
		}

		private int _Length;
		public int Length {
			get {
				return _Length;
			}
			set {
				_Length = value;
			}
		}

		/// <summary>
		/// The setter stores any int as given; nothing here checks it against Length or Content.
		/// </summary>
		private int _StartPosition;
		public int StartPosition {
			get {
				return _StartPosition;
			}
			set {
				_StartPosition = value;
			}
		}

		private DateTimePart _Type;
		public DateTimePart Type {
			get {
				return _Type;
			}
			set {
				_Type = value;
			}
		}

		#endregion


	}
}
