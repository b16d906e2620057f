using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker
{
    /// <summary>
    /// Defines all access to the fx scheduler widget.
    /// </summary>
    internal enum FxScheduleType
    {
        /// <summary>
        /// defines a basic 24 hour on/off scheduler
        /// </summary>
        eOnOff_Scheduler,
        /// <summary>
        /// defines a basic 24 hour alternate on/off scheduler
        /// </summary>
        eOnOff_Alternate_Scheduler,
        /// <summary>
        /// defines a weekly on/off scheduler
        /// </summary>
        eWeekly_Scheduler,
        /// <summary>
        /// defines a weekly alternate on/off scheduler
        /// </summary>
        eWeekly_Alternate_Scheduler
    }
}
