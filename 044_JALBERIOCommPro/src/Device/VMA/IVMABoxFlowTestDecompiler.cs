using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.CommPro.Device.VMA
{
    /// <summary>
    /// Defines the information of a decompiled box flow test object.
    /// </summary>
    public interface IBoxFlowTestInfo
    {
        /// <summary>
        /// Gets the name of the box flow test object.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the identifier of the box flow test object.
        /// </summary>
        string Id { get; }

        /// <summary>
        /// Gets the mode of the box flow test object.
        /// </summary>
        eBoxFlowTestMode Description { get; }

        /// <summary>
        /// Gets the items of the box flow test object.
        /// </summary>
        List<IBoxFlowTestItemInfo> ItemsInfo { get; }
    }

    /// <summary>
    /// Defines the information of a decompiled box flow test item.
    /// </summary>
    public interface IBoxFlowTestItemInfo
    {
        /// <summary>
        /// Gets the type identifier of the item.
        /// </summary>
        string typeId { get; }

        /// <summary>
        /// Gets the reference of the item.
        /// </summary>
        string Reference { get; }

        /// <summary>
        /// Gets the description of the item.
        /// </summary>
        string Description { get; }

        /// <summary>
        /// Gets the direction of the item.
        /// </summary>
        eDirection Direction { get; }

        /// <summary>
        /// Gets a value indicating if the item is permanent.
        /// </summary>
        bool IsPermanent { get; }
    }

    /// <summary>
    /// Defines the members of the box flow test decompiler module.
    /// </summary>
    public interface IVMABoxFlowTestDecompiler
    {
        /// <summary>
        /// Decompiles the box flow test objects contained in the byte stream.
        /// </summary>
        /// <param name="stream">Byte stream to be decompiled.</param>
        /// <returns>List of box flow test objects.</returns>
        List<IBoxFlowTestInfo> Decompile(byte[] stream);
    }
}
