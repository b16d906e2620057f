using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Network FW items interface
    /// </summary>
    public interface IObjectItem : IInternalItem
    {
        /// <summary>
        /// The AgsAppObject that belongs to the inputs, outputs and attributes
        /// </summary>
        IAppObject ContainerObject { get; }

        /// <summary>
        /// Data base specific information, depending on the network type
        /// </summary>
        IFwInfo FWInfo { get; }

        /// <summary>
        /// Set the list of types compatible with this item.
        /// </summary>
        /// <param name="list"></param>
        void SetCompatibleList(ITypeInfoList list);
    }
}
