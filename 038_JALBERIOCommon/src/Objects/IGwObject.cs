/*
 * An external object tied to a gateway device, whose items can be added, removed by name and
 * rekeyed through CalculateAllItemKeys, with an IsEmpty flag.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Devices.Gateway;

namespace JALBERIO.Common.Objects
{
    public interface IGwObject : IExternalObject
    {
        IGatewayDevice GatewayDevice
        { get; }

        [Obsolete("Use IExternalObject.RelatedDeviceKey property")]
        string GatewayDeviceKey
        { get; }

        [Obsolete("Use IExternalObject.ObjectIndex property")]
        int GwObjectID
        { get; }

        /// <summary>
        /// One AddItem serves all item kinds, while removal is split into separate methods for
        /// inputs, outputs and attributes, each taking a name.
        /// </summary>
        void AddItem (IApplicationItem oAppItem);

        IApplicationItem RemoveInput (string strName);

        IApplicationItem RemoveOutput(string strName);

        IApplicationItem RemoveAttribute(string strName);

        void CalculateAllItemKeys ();

        bool IsEmpty
        { get; }
    }
}
