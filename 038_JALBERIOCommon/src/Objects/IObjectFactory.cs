/*
 * Declares the factory for application objects, macros and their attributes, inputs and outputs,
 * and PLC, gateway and IOM objects. The Create methods return new objects. UpdatePLCObject and
 * UpdateXtXpObject return nothing and act on an object that is passed in together with an XmlNode.
 */
using System.Collections.Generic;

using System.Xml;

using JALBERIO.Utilities.Attributes;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Devices.Gateway;

namespace JALBERIO.Common.Objects
{
    [Factory]
    public interface IObjectFactory
    {
        IObjectConfiguration CreateConfiguration();
        IAppObject CreateAppObject(string strSwID);
        IAppObject CreateAppObject(string strSwId, IDevice oDevice);
        IMacroObject CreateMacro(string name);

        IAppObjects CreateAppObjects();
        IAppObjects CreateAppObjects(IEnumerable<IAppObject> oAppObjectList);

        IMacroAttribute CreateMacroAttribute(string strKey, string strName);
        IInput CreateMacroInput(string strKey, string strName, JALBERIO.Common.Types.IType oType);
        IOutput CreateMacroOutput(string strKey, string strName, JALBERIO.Common.Types.IType oType);

        //CA-addon
        IPLCObject CreatePLCObject(ePLCType PLCType);
        /// <summary>
        /// Returns void, so the XML content reaches the caller only through changes to the given
        /// PLC object.
        /// </summary>
        void UpdatePLCObject(IPLCObject oPLCObject, XmlNode oXmlNode);
        void UpdateXtXpObject(IXtXpObject oXtXpObject, XmlNode oXmlNode);

        IList<IGwObject> CreateGatewayObjects(IGatewayDevice oGatewayDevice);
        /// <summary>
        /// Takes an explicit object ID, unlike CreateGatewayObjects, which returns a list for the
        /// whole device.
        /// </summary>
        IGwObject CreateEmptyGatewayObject(IGatewayDevice oGatewayDevice, int nGwObjectID);
        IAttribute CreateGwObjAttribute(string strName, IType oType, IGatewayDevAttribBinding oBinding);

        // FX cycle extensions
        IIOMObject CreateIOMObject(IIOMDevice oIOMDevice, int index);
        IIOMVirtualObject CreateIOMVirtualObject(IIOMDevice oIOMDevice, string strSwId, string objKey);
    }
}
