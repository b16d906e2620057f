namespace JALBERIO.FX.Events
{
    using System;
    using JALBERIO.Common.Events;

	/// <summary>
	/// Defines a notification tag.
	/// </summary>
	[Serializable]
	public class NotificationTag : INotificationTag 
	{		
		private string msFWName;		
		private string msToolName;		
		private string msDescription;

		/// <summary>
		/// Creates a notification tag.
		/// </summary>
		public NotificationTag(string fwName, string toolName, string description)
		{
			// All three values are fixed at construction, since the properties have no setters.
			msFWName = fwName;
			msToolName = toolName;
			msDescription = description;
		}

		/// <summary>
		/// The Framework that this tag is linked to
		/// </summary>
		public string FwName
		{
			get { return msFWName ; }
		}

		/// <summary>
		/// The external tool that this tag is linked to.
		/// </summary>
		public string ToolName
		{
			get 	{ return msToolName ; }
		}

		/// <summary>
		/// The description of the tag.
		/// </summary>
		public string Description
		{
			get { return msDescription ; }
		}
	}
}
