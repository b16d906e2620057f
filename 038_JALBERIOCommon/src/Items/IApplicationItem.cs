using System.Linq;

using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Config;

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
        Input, Output, Undefined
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
        Parameter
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
