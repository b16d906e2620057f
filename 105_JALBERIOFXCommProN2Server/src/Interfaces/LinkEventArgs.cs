using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
	/// <summary>
	/// EventArgs for LinkEvent of IN2DataLink
	/// </summary>
	/// 	
	public class LinkEventArgs : EventArgs
	{	
		/// <summary>
		/// Fixed at construction and exposed read-only through LinkEvent.
		/// </summary>
		private LinkEvent linkEvent; 
	
		/// <summary>
		/// construct LinkEventArgs
		/// </summary>
		/// <param name="linkEvent">the link event which cause (trigger) the event</param>
		public LinkEventArgs(LinkEvent linkEvent)
		{						
			this.linkEvent = linkEvent;
		}		
		
		public LinkEvent LinkEvent
		{					
			get
			{
				return linkEvent;
			}
		}
		
	}
}
