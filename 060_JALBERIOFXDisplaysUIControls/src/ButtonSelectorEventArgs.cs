using System;

namespace JALBERIO.FX.Displays.UI.Controls
{
	/// <summary>
	/// Represents the event args for the Button Selector.
	/// </summary>
	public class ButtonSelectorEventArgs : EventArgs
	{
		private string mMessage;

		/// <summary>
		/// Stores the message as given; null is accepted and returned unchanged by Message.
		/// </summary>
		public ButtonSelectorEventArgs(string message)
		{
			mMessage = message;
		}

		/// <summary>
		/// Read-only, so the message cannot change after the event is raised.
		/// </summary>
		public string Message
		{
			get { return mMessage; }
		}
	}
}
