using System.Linq;

using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Item direction: input or output
    /// </summary>
    public enum eDirection
    {
        /// <summary>
        /// Undefined covers items that are neither input nor output.
        /// </summary>
        Input, Output, Undefined,

        // Members the callers use under these names.
        Single = 3,
        InputOutput = 4,
        Read = 5,
    }

    /// <summary>
    /// Where an item lives; None is 0 and the order of members gives the rest.
    /// </summary>
    public enum eItemCategory
    {
        None = 0,
        VolatileApplicationItem,
        PermanentApplicationItem,
        VolatileDeviceItem,
        PermanentDeviceItem,
        ExplicitPermanentDeviceItem,
        ObjectInput,
        ObjectOutput,
        ObjectAttribute,
        Parameter,

        // Members the callers use under these names.
        eVar = 10,
        eOport = 11,
        CPItem = 12,
        NETWORK_OUTPUT = 13,
        IO_VIRTUAL = 14,
        NETWORK_INPUT = 15,
        IO = 16,
        GENERIC = 17,
        ALARM = 18,
        CONSTANT = 19,
        APP_PIN = 20,
        Attribute = 21,
        Display = 22,
        ParametricPermanent = 23,
        IC_OUTPUT_IO = 24,
        IC_INPUT_IO = 25,
        PropertyItem = 26,
        NetworkItem = 27,
        SE_EXPLICIT_CP = 28,
        SE_FIXED_CP = 29,
        SE_CP = 30,
        SE_NV = 31,
        NetworkVolatile = 32,
        TIMERCP = 33,
        COUNTERCP = 34,
        Input = 35,
        EXPLICIT_CP = 36,
        NetInfo = 37,
        GOOSEInfo = 38,
        NvProperty = 39,
        VolatileInput = 40,
        PermanentInput = 41,
        DeviceInput = 42,
        DeviceOutput = 43,
        PermanentDeviceInput = 44,
        Output = 45,
    }

    /// <summary>
    /// Interface that defines an application item, which is either a Parameter, an input or an output
    /// </summary>
    public interface IApplicationItem : IStructFieldItem
    {
        /// <summary>
        /// Index of the item in the binary export.
        /// </summary>
        short ExportIndex { get; set; }
        bool IsPermanent { get; }

        /// <summary>
        /// Defines whether an item is an input or an output
        /// </summary>
        eDirection Direction { get; }

        /// <summary>
        /// Determines whether this item can be associated to Devices which are bounded to an FC.
        /// </summary>
        /// <remarks>Used to show available devices on application bounding.</remarks>
        bool IsFieldItem { get; set; }

        /// <summary>
        /// If the item has already been added to the application for the first time, 
        /// it would be automatically renamed removing the "(N)" from its name.
        /// </summary>
        /// <remarks>In that case, the complete name would be used as UserName from then on.</remarks>
        string CompleteName { get; }

        /// <summary>
        /// Name set by the user for this item.
        /// </summary>
        string UserName { get; set; }
        /// <summary>
        /// Types this item may take.
        /// </summary>
        ITypeInfoList AvailableTypes { get; set; }
        /// <summary>
        /// True when the item is connected to another item.
        /// </summary>
        bool IsConnected { get; }

        /// <summary>
        /// Storage category of the item.
        /// </summary>
        eItemCategory ItemCategory { get; }
    }
}
