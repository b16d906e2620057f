/*
 * Models a gateway on the local bus: its protocol type, a Sys91 subtype, an N2 master device
 * class, its points, and gateway objects created by the object factory. The constructor requires a
 * master class for N2Open devices and a subtype for Sys91 devices. Clone produces a deep copy
 * through CloningUtility and then CopyFrom, which copies the selection flags and re-resolves
 * commands and modes through the shared tables. Database queries for any device go to the single
 * DBase instance.
 */
using System;
using System.Collections.Generic;
using System.Text;

using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Objects;

using JALBERIO.FX.Common;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Devices.Gateway
{
    [Serializable]
    class GatewayDevice : LocalBusDevice, IGatewayDevice
    {
        private eGwDeviceType m_eGwDeviceType;
        private IList<IGatewayDevPoint> m_oGwPointList;
        
        string m_strDevSubType;

        string m_strMasterDeviceClass;

        /// <summary>
        /// Excluded from serialization; Clone keeps the reference and writes it back to this device
        /// afterwards.
        /// </summary>
        [NonSerialized]
        private IList<IGwObject> m_oGwObjectList;

        /// <summary>
        /// The base sets name and key and leaves the address at -1. Both checks run after the
        /// fields are assigned and throw ArgumentException: an N2Open device with a null or empty
        /// master class, or a Sys91 device with a null or empty subtype.
        /// </summary>
        internal GatewayDevice(eGwDeviceType GwDeviceType, string strGwSubType, string strKey, string strName, string strMasterDeviceClass) :
               base(strName, strKey)
        {
            m_eGwDeviceType = GwDeviceType;
            m_strDevSubType = strGwSubType;
            m_strMasterDeviceClass = strMasterDeviceClass;

            if ((string.IsNullOrEmpty(strMasterDeviceClass)) && (m_eGwDeviceType == eGwDeviceType.N2Open))
            {
                throw new ArgumentException("GatewayDevice.CTOR() - \"strMasterDeviceClass\" parameter cannot be null");
            }

            if ((string.IsNullOrEmpty(strGwSubType)) && (m_eGwDeviceType == eGwDeviceType.Sys91))
            {
                throw new ArgumentException("GatewayDevice.CTOR() - \"strGwSubType\" parameter cannot be null");
            }
        }

        // To avoid using the master device class for Sys91 Devices
        internal GatewayDevice(eGwDeviceType GwDeviceType, string strGwSubType, string strKey, string strName) :
               this(GwDeviceType, strGwSubType, strKey, strName, null)
        {
        }

        #region IGatewayDevice Impementation

        /// <summary>
        /// The getter creates an empty list on first read; assigning null makes the next read
        /// create a fresh one.
        /// </summary>
        public IList<IGatewayDevPoint> Points
        {
            get
            {
                if (m_oGwPointList == null)
                {
                    m_oGwPointList = new List<IGatewayDevPoint>();
                }
                return m_oGwPointList; 
            }
            set { m_oGwPointList = value; }
        }

        public eNetworkDeviceType DeviceType
        {
            get { return eNetworkDeviceType.Gateway; }
        }

        public eGwDeviceType GatewayType
        {
            get { return m_eGwDeviceType; }
        }

        public string GatewaySubType
        {
            get { return m_strDevSubType; }
        }

        public INetworkDevice Parent
        {
            get { throw new NotImplementedException(); }
        }

        public string MasterDeviceClass { get { return m_strMasterDeviceClass; } }



        #endregion

        #region IGwDevice IMPLEMENTATION

        /// <summary>
        /// Stays null until CreateGatewayObjects runs or a list is assigned.
        /// </summary>
        public IList<IGwObject> GatewayObjects
        {
            get { return m_oGwObjectList; }
            set { m_oGwObjectList = value; }
        }


        #endregion


        /// <summary>
        /// Copies the name, then pairs points, attributes and bindings purely by index. The source
        /// therefore needs at least as many entries at each level as this device has points and as
        /// its own points have attributes and bindings.
        /// </summary>
        public void CopyFrom(IGatewayDevice oGatewayDevice)
        {
            this.Name = oGatewayDevice.Name;

            // copy all the points

            for (int i = 0; i < this.m_oGwPointList.Count; i++)
            {
                pCopyGwPoint(this.m_oGwPointList[i], oGatewayDevice.Points[i]);
            }
        }

        /// <summary>
        /// A linear search returns the first object with the ID, or null when there is no match or
        /// no list yet.
        /// </summary>
        public IGwObject GetGwObjectFromID(int nGwObjectID)
        {
            if (m_oGwObjectList != null)
            {
                foreach (IGwObject oGwObject in m_oGwObjectList)
                {
                    if (oGwObject.GwObjectID == nGwObjectID)
                    {
                        return oGwObject;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Each call asks the factory for a new list and replaces the previous one.
        /// </summary>
        public IList<IGwObject> CreateGatewayObjects()
        {
            IObjectFactory oFactory = FactoryRepository.GetFactory<IObjectFactory>();
            m_oGwObjectList = oFactory.CreateGatewayObjects(this);

            return m_oGwObjectList;
        }

        
        /// <summary>
        /// Every gateway device returns the same DBase instance.
        /// </summary>
        public IGatewayDBase DataBase
        {
            get
            {
                return DBase.GetInstance();
            }
        }
        
        /// <summary>
        /// Builds text such as "Gw1 (Sys91,DX)" for Sys91 devices, or "Gw2 (N2Open)" for N2Open
        /// devices, which have no subtype.
        /// </summary>
        public override String ToString()
        {
            StringBuilder oStrB = new StringBuilder();
            oStrB.Append(this.Name);
            oStrB.Append(" (");
            oStrB.Append(m_eGwDeviceType.ToString());
            if (m_eGwDeviceType == eGwDeviceType.Sys91)
            {
                oStrB.Append(",");
                oStrB.Append(m_strDevSubType);
            }
            oStrB.Append(")");
            return oStrB.ToString();
        }

        public object Clone()
        {
            // Since m_oGwObjectList can't be cloned, it saved, the deep-clone of all the rest takes place 
            // and then the originals objects are rebinded and restored in the source.

            IList<IGwObject> oListGwObjects = m_oGwObjectList;

            // let's clone 'this' and create the clone-device
            IGatewayDevice oGatewayDeviceClone = CloningUtility.Clone<IGatewayDevice>(this);

            // copy the values to clone the device specification
            oGatewayDeviceClone.CopyFrom(this);

            m_oGwObjectList = oListGwObjects;

            return oGatewayDeviceClone;
        }

        /// <summary>
        /// Pairs attributes of the two points by index, up to the source's count.
        /// </summary>
        private void pCopyGwPoint(IGatewayDevPoint oTargetGwPoint, IGatewayDevPoint oSourceGwPoint)
        {
            // attributes
            for (int i = 0; i < oSourceGwPoint.Attributes.Count; i++)
            {
                pCopyGwAttribute(oTargetGwPoint.Attributes[i], oSourceGwPoint.Attributes[i]);
            }
        }

        /// <summary>
        /// Copies the selection flags, then each binding's mode through the table that matches its
        /// direction: write modes for IN and ATT, read modes for OUT. ATT bindings also receive the
        /// source's value.
        /// </summary>
        private void pCopyGwAttribute(IGatewayDevAttribute oTargetGwAttrib, IGatewayDevAttribute oSourceGwAttrib)
        {

            oTargetGwAttrib.Selected = oSourceGwAttrib.Selected;

            // attribute bindings

            for (int i = 0; i < oSourceGwAttrib.Bindings.Count; i++)
            {
                IGatewayDevAttribBinding oTargetBinding = oTargetGwAttrib.Bindings[i];
                IGatewayDevAttribBinding oSourceBinding = oSourceGwAttrib.Bindings[i];

                oTargetBinding.Selected = oSourceBinding.Selected;
                // Commands and modes are looked up by ID again in the shared tables, so the clone
                // refers to the table instances rather than to the source's objects. A null source
                // N2Cmd, as an Input binding starts out with, is copied as null.
                oTargetBinding.N2Cmd = (oSourceBinding.N2Cmd == null) ? null : N2Commands.Instance[oSourceBinding.N2Cmd.ID];

                switch (oSourceBinding.BindingType)
                {
                    case eBindingType.IN:
                        oTargetBinding.IOMode = WriteModes.Instance[oSourceBinding.IOMode.ID];
                        break;

                    case eBindingType.OUT:
                        oTargetBinding.IOMode = ReadModes.Instance[oSourceBinding.IOMode.ID];
                        break;

                    case eBindingType.ATT:
                        oTargetBinding.IOMode = WriteModes.Instance[oSourceBinding.IOMode.ID];
                        oTargetBinding.Value = oSourceBinding.Value; 
                        break;
                }

            }
        }
    }
}
