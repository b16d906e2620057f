/*
 * Builds application objects by deserializing template streams from the shared ObjectPool and then
 * adapting them for devices, PLC kinds, IOM devices and gateways. pCreateObject is the common path
 * for app, PLC and IOM objects: it sets the pool's IOM flag, then deserializes a new instance from
 * the template stream for a software ID. CreateAppObject with a device rebinds hardware attribute
 * types to that device's enums. CreatePLCObject and CreateIOMObject start from fixed template IDs
 * and copy the template's fields into new concrete objects, while gateway creation is handed to a
 * GwObjectManager.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Collections;

using JALBERIO.FX.Objects.Items;
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Types;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.FX.Objects.XTXP;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FX.Common;
#endregion


namespace JALBERIO.FX.Objects.Factories
{
    public class ReflectionObjectFactory : IObjectFactory
    {
        /// <summary>
        /// Objects path taken once from the DBConnections singleton at construction; it is used
        /// only when updating XtXp objects from XML.
        /// </summary>
        private string m_strObjectPath;
        
        public ReflectionObjectFactory()
        {
            m_strObjectPath = DBConnections.GetInstance().ObjectsPath;
        }

        private IAppObject pCreateObject(string strSwID, bool isIOMMetaApplication)
        {
            IAppObject oAppObject = null;

            ObjectPool oObjectPool = ObjectPool.GetInstance();

            // The flag is set on the pool singleton before the template stream is requested, and
            // it stays set for later callers of the pool.
            oObjectPool.SetIsIOMApplication(isIOMMetaApplication);

            // create a new instance to be returned.
            System.IO.Stream objectStream = oObjectPool.GetTemplateAppObjectStream(strSwID);

            // The as cast returns null, not an exception, when the deserialized object is not an
            // IAppObject.
            oAppObject = CloningUtility.Deserialize(objectStream) as IAppObject;

            return oAppObject;
        }
        #region IControlEngineObjectFactory Members

        public IObjectConfiguration CreateConfiguration()
        {
            return ObjectConfiguration.GetInstance();
        }


        public IAppObjects CreateAppObjects()
        {
            return new AppObjects();
        }

        /// <summary>
        /// Items are added in enumeration order; an empty sequence yields an empty collection.
        /// </summary>
        public IAppObjects CreateAppObjects(IEnumerable<IAppObject> oAppObjectList)
        {
            AppObjects oAppObjects = new AppObjects();
            foreach (IAppObject oAppObject in oAppObjectList)
            {
                oAppObjects.Add(oAppObject);
            }

            return oAppObjects;
        }

        public IMacroObject CreateMacro(string name)
        {
            // The one name argument is passed as both constructor arguments.
            IMacroObject oMacroObject = new MacroObject(name, name);

            return oMacroObject;
        }
        public IAppObject CreateAppObject(String strSwID)
        {
            return pCreateObject(strSwID, false);
        }
        public IAppObject CreateAppObject(String strSwID, IDevice oDevice)
        {
            // The device is read here for its IOM flag, so oDevice must be non-null by this point.
            IAppObject oAppObject = pCreateObject(strSwID, oDevice.IsIOMDevice);

            eAppObjectType oAppObjectType = oAppObject.AppObjectType;
            // The object type is treated as a bit set, so the test is true whenever the
            // DeviceDependent bits are all present, even if other flags are combined with it.
            bool bIsDeviceDependent = (((int)oAppObjectType & (int)eAppObjectType.DeviceDependent) == (int)eAppObjectType.DeviceDependent);
            if (bIsDeviceDependent)
            {
                Check.Assert(oDevice != null, "Device cannot be null for DeviceDependent objects");

                // A type table built from the device's hardware enums; each HWAttribute's
                // DeviceDependent string is used as the key into it.
                VariableTypes oLiveEnums = new VariableTypes(oDevice.HardwareEnumTypeList);

                if (oAppObject.Attributes != null)
                {
                    HWAttribute oHWAttribute;
                    string strDeviceDependent;
                    IType oType;
                    foreach (IAttribute attrib in oAppObject.Attributes)
                    {
                        oHWAttribute = attrib as HWAttribute;
                        if (oHWAttribute != null)
                        {
                            strDeviceDependent = oHWAttribute.DeviceDependent;
                            oType = oLiveEnums[strDeviceDependent];

                            // The type is replaced before SetDefault so the default is computed
                            // for the device's own type rather than the template's.
                            oHWAttribute.Type = oType;
                            oHWAttribute.SetDefault();
                        }
                    }
                }
            }

            return oAppObject;
        }

        public IMacroAttribute CreateMacroAttribute(string strKey, string strName)
        {
            MacroAttribute att = new MacroAttribute(strName, strKey);
            return att;
        }

        public IInput CreateMacroInput(string strKey, string strName, IType oType)
        {
            // The initializer assigns Type and Key after the constructor runs, since the
            // constructor is given no type.
            IInput oInput = new Input(strName, true, null, false)
            {
                Type = oType, Key = strKey
            };
            return oInput;
        }
        public IOutput CreateMacroOutput(string strKey, string strName, IType oType)
        {
            IOutput oOutput = new Output(strName, oType, false)
            {
                Key = strKey
            };
            return oOutput;
        }

        #region IObjectFactory members

        public void UpdateXtXpObject(IXtXpObject oXtXpObject, XmlNode oXmlNode)
        {
            XTXPObjectFactory.UpdateFromXmlNode(oXtXpObject, oXmlNode, m_strObjectPath);
        }

        public void UpdatePLCObject(IPLCObject oPLCObject, XmlNode oXmlNode)
        {
            PLCObjectFactory.UpdateFromXmlNode(oPLCObject, oXmlNode);
        }

        public IPLCObject CreatePLCObject(ePLCType PLCType)
        {
            ObjectPool oObjectPool = ObjectPool.GetInstance();

            // The fixed "O_PLC_ID" template supplies only the name, description, software ID,
            // category and dimensions of every PLC object.
            IAppObject oAppObject = pCreateObject("O_PLC_ID", false);

            PLC.PLCObject poPLan = null;

            IFwDimension oFwDim = oAppObject.FwDimension;
            // A new FwDimension is built from the template's three values so the PLC object gets
            // its own dimension instance.
            IFwDimension varDim = new FwDimension(oFwDim.CDB, oFwDim.DDB, oFwDim.SDB);

            switch (PLCType)
            {
                // Ladder is rejected with an exception; no object is built for it.
                case ePLCType.PLC_Ladder:
                    throw new Exception(
                        "ReflectionObjectFactory.CreatePLCObject() - Unmanaged case \"PLC_Ladder\"");
                    
                case ePLCType.PLC_IL:
                    poPLan = new PLC.PLCObject(
                        ePLCType.PLC_IL,
                        oAppObject.Name,
                        oAppObject.Description,
                        null,
                        oAppObject.SwID,
                        oAppObject.Category,
                        varDim,
                        1052);
                    break;

                case ePLCType.PLC_FSM:
                    poPLan = new PLC.FSM.PLC_FSM(
                        oAppObject.Name,
                        oAppObject.Description,
                        null,
                        oAppObject.SwID,
                        oAppObject.Category,
                        varDim,
                        1052,
                        false);
                    break;

                // Any other value, PLC_NONE included, gives a plain PLCObject typed as PLC_NONE.
                default:
                    poPLan = new PLC.PLCObject(
                        ePLCType.PLC_NONE,
                        oAppObject.Name,
                        oAppObject.Description,
                        null,
                        oAppObject.SwID,
                        oAppObject.Category,
                        varDim,
                        1052);
                    break;
            }

            // The profile is attached before item keys are set, so key assignment also sees the
            // items the profile brings in.
            poPLan.AttachProfile(PLCObjectFactory.CreatePlcProfileFromTemplate(oAppObject));
            ObjectFactory.SetObjectItemKeys(poPLan);

            return poPLan;
        }


        #endregion
        #endregion

        #region IWebServerObjectFactory Members

        public IList<IGwObject> CreateGatewayObjects(JALBERIO.Common.Devices.Gateway.IGatewayDevice oGatewayDevice)
        {
            // The manager is bounded by the gateway database's input, output and attribute limits;
            // the empty-object path below uses a manager built without limits.
            JALBERIO.FX.Objects.Gateway.GwObjectManager oGwMgr = new JALBERIO.FX.Objects.Gateway.GwObjectManager(
                oGatewayDevice.DataBase.InputLimit,
                oGatewayDevice.DataBase.OutputLimit,
                oGatewayDevice.DataBase.AttributeLimit 
                );

            return oGwMgr.CreateGatewayObjects (oGatewayDevice);
        }

        public IGwObject CreateEmptyGatewayObject( JALBERIO.Common.Devices.Gateway.IGatewayDevice oGatewayDevice,int nGwObjectID)
        {
            JALBERIO.FX.Objects.Gateway.GwObjectManager oGwMgr = new JALBERIO.FX.Objects.Gateway.GwObjectManager();

            return oGwMgr.CreateEmptyGatewayObject( oGatewayDevice, nGwObjectID );
        }

        public IAttribute CreateGwObjAttribute(String strName, IType oType, JALBERIO.Common.Devices.Gateway.IGatewayDevAttribBinding oBinding)
        {
            return new JALBERIO.FX.Objects.Gateway.GatewayAttribute(strName, oType, oBinding);
        
        }

        #endregion

        #region IIOMObjectFactory Members

        public IIOMObject CreateIOMObject(IIOMDevice oIOMDevice, int index)
        {
            ObjectPool oObjectPool = ObjectPool.GetInstance();

            // The "O_IOM_ID" template is always built with the IOM flag false, and the cast throws
            // InvalidCastException if it is not an INativeObject.
            INativeObject oNativeObject = (INativeObject)this.pCreateObject("O_IOM_ID", false);

            IOMObject oIOMObject = new IOMObject(
                oNativeObject.Name,
                oNativeObject.Description,
                null,
                oNativeObject.SwID,
                oNativeObject.Category,
                oNativeObject.FwDimension,
                oNativeObject.FwID,
                oIOMDevice.Key,
                index);
            
            // User name is the device name plus the index, e.g. device "IOM1" with index 3 gives
            // "IOM1_3".
            oIOMObject.UserName = oIOMDevice.Name + "_" + index;

            return oIOMObject;
        }

        public IIOMVirtualObject CreateIOMVirtualObject(IIOMDevice oIOMDevice, string strSwId, string objKey)
        {
            ObjectPool oObjectPool = ObjectPool.GetInstance();

            // The direct cast requires strSwId to name a template that deserializes to an
            // IOMVirtualObject; otherwise it throws.
            IOMVirtualObject oIOMVirtualObject = (IOMVirtualObject) this.pCreateObject(strSwId, false);
           
            oIOMVirtualObject.ObjectKey = objKey;
            oIOMVirtualObject.RelatedDeviceKey = oIOMDevice.Key;

            return oIOMVirtualObject;
        }

        #endregion


    }
}
