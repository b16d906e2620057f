using System;

using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Objects
{
    /// <summary>
    /// Keys accepted by IXtXpObject.GetAttribute; Unknown is 0.
    /// </summary>
    public enum eXtXpAttribute
    {
        Unknown = 0,
        Priority = 1,
        N2_Address = 2,
        Powerline_Freq = 3,
        Behaviour_OnCommFailure = 4,
        MaxTimeBetweenComm = 5,
        DO_PulseTime = 6,

        // Members the callers use under these names.
        SiteName = 7,
        DeviceDescription = 8,
        Analog_Input_Swap = 9,
        Analog_Input_RTD = 10,
        System_Auto_Adjust = 11,
        Value_On_Communication_Failure = 12,
    }

    /// <summary>
    /// Object that is both native and application-level and owns its expansion modules.
    /// </summary>
    public interface IXtXpObject : INativeObject, IAppObject
    {
        // Expansion modules interface
        void CreateModules(Byte nRowIndex, Byte nColIndex);

        // property required by AppBuilder 5.0
        string FirstModuleID { get; set; }

        // expansion modules
        IReadOnlyList<IXPModule> ExpModules { get; }

        /// <remarks>
        /// sum of values in ExpModules part related to each AO, AI etc. (item can consist of parts)
        /// </remarks>
        Byte NumAOs { get; }
        /// <summary>
        /// Each of these totals is a byte, so a total above 255 cannot be represented.
        /// </summary>
        Byte NumAIs { get; }
        Byte NumDOs { get; }
        Byte NumDIs { get; }

        // explicit values
        Byte NumberOfModules { get; }
        /// <summary>
        /// Given directly by the object, not summed from the modules.
        /// </summary>
        Byte NumberOfCounters { get; }


        /// <summary>
        /// Text encodings of the I/O map, types and modules, in the form the device expects.
        /// </summary>
        string XT_IO_Map { get; }
        string XT_IO_Typ { get; }
        string XT_IO_Mod { get; }


        /// <summary>
        /// Fetches one attribute selected by the eXtXpAttribute key.
        /// </summary>
        IAttribute GetAttribute(eXtXpAttribute attType);
    }
}
