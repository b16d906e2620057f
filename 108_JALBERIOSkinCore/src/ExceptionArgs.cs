/*
 * Event data carrying the exception behind a failed condition, read or write, shared by the three
 * handler delegates declared beside it. Cancel starts false and handlers may set it for the raiser
 * to read back.
 */
using System;
using System.Net.NetworkInformation;


namespace JALBERIO.Skin.Core
{
	public delegate void InvalidConditionHandler(object sender, ExceptionArgs e);

	public delegate void WriteFailedHandler(object sender, ExceptionArgs e);

	public delegate void ReadFailedHandler(object sender, ExceptionArgs e);

	public class ExceptionArgs : EventArgs
	{
		#region implementation of member elements

		private Exception mException;

		private bool mCancel;

		#endregion implementation of member elements

		#region constructrion(s)

		public ExceptionArgs(Exception exception)
		{
			mException = exception;
		}

		#endregion constructrion(s)

		#region interface

		public bool Cancel
		{
			get { return mCancel; }
			set { mCancel = value; }
		}

		public Exception Exception
		{
			get { return mException; }
		}

		#endregion interface
	}
}
