using System;
using JALBERIO.Common.Items;
using JALBERIO.FX.Displays.Interfaces.Accounts;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Schedulers
{
	/// <summary>
	/// Interface for a logical scheduler.
	/// </summary>
	public interface IApplicationScheduler : IActivableItem
    {
        /// <summary>
        /// Scheduler type.
        /// </summary>
        IPointType Type { get; }
        /// <summary>
        /// Identification name.
        /// </summary>
        string DisplayName { get; set; }
        /// <summary>
        /// Scheduler edit password level.
        /// </summary>
        ILevel EditPasswordLevel { get; set; }
        /// <summary>
        /// Schduler view password level.
        /// </summary>
        ILevel ViewPasswordLevel { get; set; }
        /// <summary>
        /// Referenced application item.
        /// </summary>
        IApplicationItem ReferencedItem { get; }
    }
}
