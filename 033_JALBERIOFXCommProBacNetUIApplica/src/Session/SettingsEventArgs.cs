/*
 * Passes the current protocol settings and object settings to event handlers. It exposes the
 * polling rates, request timeout, retry count, write priority, Who-Is wait time and reset flag.
 * Each property reads from the stored settings object when the property is called. A null argument
 * therefore fails only when a property backed by that argument is read.
 */
using System;
using JALBERIO.FXCommProBacNet.UI.Application.Session.Settings;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
	/// <summary>
	/// Summary description for SettingsEventArgs.
	/// </summary>
	public class SettingsEventArgs : EventArgs
	{
		#region Private Attributes
		private ProtocolSettings _currentProtocolSettings;
		private ObjectSettings _currentObjectSettings;
		#endregion

		#region Public
		public SettingsEventArgs(ProtocolSettings ps, ObjectSettings os)
		{
			_currentProtocolSettings = ps;
			_currentObjectSettings = os;
		}

		public int DevicePollingRate
		{
			get	{return _currentObjectSettings.DevicePollingRate;}
		}

		public int ObjectPollingRate
		{
			get	{return _currentObjectSettings.ObjectPollingRate;}
		}

		public int RequestTimeout
		{
			// RequestTimeout exposes the protocol's confirmed-request timeout under a shorter
			// name.
			get{return _currentProtocolSettings.ConfirmRequestTimeout;}
		}

		public int NumberOfRetry
		{
			get{return _currentProtocolSettings.NumberOfRetry;}
		}


		public int WritePropertyPriority
		{
			get	{return _currentObjectSettings.WritePropertyPriority;}
		}

		public int WhoIsWaitTimeOut
		{
			get	{return _currentProtocolSettings.WhoIsWaitTimeOut;}
		}

		public bool IsReset
		{
			get	{return _currentObjectSettings.ResetToDefault;}
		}
		#endregion
	}
}
