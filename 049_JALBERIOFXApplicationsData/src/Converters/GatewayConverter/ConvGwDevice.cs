/*
 * Models one field device that gateway objects reach at a bus address. The constructor maps the
 * upper-cased device name to a Type and SubType. The converter then adds to OldAppObjects the
 * input gateway objects that reference the device, and sets or merges its points into GwPoints.
 * BuildNewGwObjects replaces NewAppObjects with new gateway objects, one per object the device
 * model produces, and also adds each one to the caller's shared object list. Every user name seen
 * at this address is kept, and lookups by name ignore case.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.FX.Applications.Data;

using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    class ConvGwDevice
    {
        #region Constants
        /// <summary>
        /// These are the values the constructor stores in Type and SubType; the converter switches
        /// on the two Type constants to choose how the points are built.
        /// </summary>
        internal const string K_TYPE_SYS91 = "Sys91";
        internal const string K_TYPE_N2OPEN = "N2Open";
        internal const string K_SUBTYPE_DX = "DX";
        internal const string K_SUBTYPE_TC = "TC";

        /// <summary>
        /// This is the step between consecutive new objects in BuildNewGwObjects, added to the
        /// position of the first old object.
        /// </summary>
        private const int K_X_OFFSET = 100;
        private const int K_Y_OFFSET = 300;
        #endregion

        #region Private members
        private int m_nAddress;
        private string m_strKey;
        private string m_strType;
        private string m_strSubType;

        private string m_strUserName;
        private string m_strDeviceName;

        /// <summary>
        /// The converter sets this the first time it sees the address and merges later entries for
        /// the same address into it.
        /// </summary>
        private IConvGwPoints m_oGwPoints;

        /// <summary>
        /// The first object in this list supplies the base position for the new objects.
        /// </summary>
        private ConvAppObjects m_oOldGwObjects = new ConvAppObjects();
        /// <summary>
        /// Each BuildNewGwObjects call replaces this list, so it holds only the result of the last
        /// build.
        /// </summary>
        private ConvAppObjects m_oNewGwObjects = new ConvAppObjects();

        private List<string> m_oListUserNames = new List<string>();
        #endregion

        #region Class constructor
        internal ConvGwDevice(int nAddress, string strDeviceName, string strUserName)
        {
            m_nAddress = nAddress;
            // Each device gets a new GUID, which the converter writes as DevKey on every new
            // object of the device.
            m_strKey = Guid.NewGuid().ToString();
            m_strUserName = strUserName;

            m_oListUserNames.Add(strUserName);

            m_strDeviceName = strDeviceName.ToUpper();

            // The switch uses the upper-cased name stored in DeviceName, so the case of the
            // given name does not matter.
            switch(m_strDeviceName)
            {
                case "DX-9100":
                    m_strType = K_TYPE_SYS91;
                    m_strSubType = K_SUBTYPE_DX;
                    break;
                case "TC-9100":
                    m_strType = K_TYPE_SYS91;
                    m_strSubType = K_SUBTYPE_TC;
                    break;
                case "N2OPEN_DEVICE":
                    m_strType = K_TYPE_N2OPEN;
                    m_strSubType = "";
                    break;
                // The converter's catch records this as a critical error, which ends that
                // conversion.
                default:
                    throw new NotImplementedException("Unknown Device Name: \"" + strDeviceName + "\"");
            }
        }
        #endregion Class constructor

        #region Properties
        internal int Address
        {
            get { return m_nAddress; }
        }

        internal string Key
        {
            get { return m_strKey; }
        }

        internal string Type
        {
            get { return m_strType; }
        }

        internal string SubType
        {
            get { return m_strSubType; }
        }

        internal string UserName
        {
            get { return m_strUserName; }
        }

        internal IConvGwPoints GwPoints
        {
            get { return m_oGwPoints; }
            set { m_oGwPoints = value; }
        }

        internal ConvAppObjects OldAppObjects
        {
            get { return m_oOldGwObjects; }
        }

        internal ConvAppObjects NewAppObjects
        {
            get { return m_oNewGwObjects; }
        }

        internal string DeviceName
        {
            get { return m_strDeviceName; }
        }
        #endregion Properties

        #region Methods
        /// <summary>
        /// Each position is the integer part of the first old object's position plus the step times
        /// the number of objects already built. With a base of "250.7" and "40", the first object
        /// lands at 250/40, the second at 350/340 and the third at 450/640. OldAppObjects must
        /// therefore hold at least one object.
        /// </summary>
        internal void BuildNewGwObjects(ConvAppObjects oAppObjects, IGatewayDevice oGatewayDevice)
        {
            ConvAppObject oNewGwObj;
            ConvAppObjectProfile oGwObjProfile;

            m_oNewGwObjects = new ConvAppObjects();

            IEnumerable<IGwObject> oEnumGwObjects = oGatewayDevice.CreateGatewayObjects();

            int nXpos;
            int nYpos;

            foreach (IGwObject oGwObject in oEnumGwObjects)
            {
                nXpos = pGetIntegerPart(OldAppObjects[0].Xpos);
                nYpos = pGetIntegerPart(OldAppObjects[0].Ypos);
                nXpos += K_X_OFFSET * m_oNewGwObjects.Count;
                nYpos += K_Y_OFFSET * m_oNewGwObjects.Count;

                oNewGwObj = new ConvGwObject(oAppObjects, UserName, nXpos.ToString(), nYpos.ToString());
                oGwObjProfile = new ConvAppObjectProfile(oGwObject);
                oNewGwObj.AttachProfile(oGwObjProfile);
                m_oNewGwObjects.Add(oNewGwObj);
                ((ConvGwObject)oNewGwObj).GwObjID = oGwObject.GwObjectID;

                oAppObjects.Add(oNewGwObj);
            }
        }

        /// <summary>
        /// Duplicates are detected ignoring case, so "Ahu1" is not stored after "AHU1".
        /// </summary>
        internal void AddUserName(string strUserName)
        {
            if (this.HasUserName(strUserName))
                return;

            m_oListUserNames.Add(strUserName);
        }

        internal bool HasUserName(string strUserName)
        {
            foreach (string strUserNameStored in m_oListUserNames)
            {
                if (strUserNameStored.ToUpper() == strUserName.ToUpper())
                    return true;
            }

            return false;
        }

        /// <summary>
        /// This truncates rather than rounds: "123.45" and "123,45" both give 123, and "-7.9" gives
        /// -7. Text with nothing before the separator, such as ".5", leaves an empty string, and
        /// int.Parse rejects that with a FormatException.
        /// </summary>
        private int pGetIntegerPart(string strNumber)
        {
            strNumber = strNumber.Replace('.', ',');
            int nIndex = strNumber.IndexOf(',');
            string strIntegerPart = strNumber;

            if (nIndex != -1)
                strIntegerPart = strNumber.Substring(0, nIndex);

            return int.Parse(strIntegerPart);
        }

        public override string ToString()
        {
            return m_strUserName + " {Address=" + m_nAddress + "}";
        }
        #endregion Methods
    }
}
