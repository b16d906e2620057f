using System;

namespace JALBERIO.Common.Events
{
	/// <summary>
	/// This interface defines the IEvent's configuration that are project dependant
	/// </summary>
	public interface IEventsConfig
	{
        /// <summary>
        /// Maximum number of Event that can be defined
        /// </summary>
		Int32 MaxEventsNumber { get; }

        /// <summary>
        /// Maximum number of highest priority Events that can be displayed
        /// </summary>
        Int32 MaxEventsToDisplay { get; }

        /// <summary>
        /// Flag switching on and off the event ack management in the display
        /// </summary>
		Boolean AckManagement { get; }

		/// <summary>
		/// Logic IEvent template; containing default states and notification priorities
		/// </summary>
        ILogicEvent SystemEventTemplate{ get; }
	}
}
