/*
 * Lists eight controller operations, from time synchronization to P2P. Each has an explicit value
 * from 0 to 7, so its number holds if members are reordered.
 */
using System;
using System.Xml.Serialization;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    /// <summary>
    /// Flags associated with controller capabilities
    /// </summary>
    public enum eControllerCapability
    {
        TIME_SYNC = 0,
        DOWNLOAD_APPLICATION = 1,
        UPLOAD_APPLICATION = 2,
        TREND_UPLOAD = 3,
        EXPLORE_PROFILE = 4,
        REINITIALIZE = 5,
        DOWNLOAD_FIRMWARE = 6,
        P2P = 7
    }
}
