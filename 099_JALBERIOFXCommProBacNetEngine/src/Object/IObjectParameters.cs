/*
 * Object-level settings that report changes: the confirmed-request timeout, retry count, device
 * and object polling rates, and the priority used for property writes. Clone and CopyFrom move
 * values from one instance to another.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.Object
{
    public interface IObjectParameters
        : IEngineParameters
    {
        #region Properties
        int ConfirmRequestTimeout
        {
            get;
            set;
        }
        int NumberOfRetry
        {
            get;
            set;
        }
        int DevicePollingRate
        {
            get;
            set;
        }
        /// <summary>
        /// An int here, while IPollableItem.PollingRate on each object is a double.
        /// </summary>
        int ObjectPollingRate
        {
            get;
            set;
        }
        int WritePropertyPriority
        {
            get;
            set;
        }
        #endregion

        #region Interface Methods
        IObjectParameters Clone();
        void CopyFrom(IObjectParameters parms);
        #endregion  
    }
}
