/*
 * Shared enums and delegates for the simulator engine: priority stages, hardware and XTXP I/O
 * channel codes, legacy command codes, core device state flags, and callback signatures that
 * receive a CoreDevice.
 */
using System.Collections.Concurrent;

using JALBERIO.Common.Utilities;
using JALBERIO.FX;
using JALBERIO.FX.Simulator;
using JALBERIO.Common.Collections;

namespace FXSimulatorEngine
{
    public enum ePriority : byte
    {
        Initialized = 0,
        Normal,
        Firable,
        Fired,
    }

    public delegate void ClockUpdate(CoreDevice cd);


    public enum eHwIoType : int
    {
        HW_BI_VALUE = 1,
        HW_BO_VALUE,
        HW_AI_VALUE,
        HW_AO_VALUE,  //4
        HW_BO_MODE,
        HW_BO_PUL_LEN,
        HW_BO_FREQ_ON,
        HW_BO_FREQ_OFF, //8
        /// <summary>
        /// Each XTXP code is 128 plus an HW code, so 129 pairs with HW_BI_VALUE = 1 and 132 with
        /// HW_AO_VALUE = 4; 137 has no HW partner listed.
        /// </summary>
        XTXP_BI_VALUE = 129,  // 0x81
        XTXP_BO_VALUE = 130,  // 0x82
        XTXP_AI_VALUE = 131,  // 0x83
        XTXP_AO_VALUE = 132,  // 0x84
        XTXP_DI_COUNTER = 137,  // 0x89
    }

    public delegate void WriteDoneHandler(CoreDevice cd, InputBase ib);
    public delegate void dlgWatchListUpdating(SyncronizedCollection oeCoreDevWatchList, eWatchMode wmMode);

    public enum eLegacyCmd : int
    {
        CMD_OBJPROC = 1,
        CMD_HWPROC,
        CMD_OBJINIT
    };

    /// <summary>
    /// Members other than CorDevNone and CorDevStop are distinct powers of two, so states can be
    /// combined with bitwise OR.
    /// </summary>
    public enum eCoreDeviceState : int
    {
        CorDevNone = 0,

        /// <summary>
        /// It may name members declared further down, since C# enum members can reference each
        /// other regardless of order; its value is 256 | 512 = 768.
        /// </summary>
        CorDevStop = (CorDevObjStopped | CorDevHwStopped),      // Both CorDevObjStopped and CorDevHwStopped are TRUE
        CorDevRun = 2,
        CorDevStep = 4,
        CorDevClose = 8,

        CoreObjOffLine = 16,
        CoreHwIoOffLine = 32,

        CorDevOffLine = 64,

        CorDevStopping = 128, // 1 << 7

        CorDevObjStopped = 256, // 1 << 8 indicates that the application is stopped
        CorDevHwStopped = 512,   // 1 << 9 indicates that the I/O is stopped
    };
}
