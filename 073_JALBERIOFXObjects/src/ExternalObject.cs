/*
 * Native object tied to an external device. Besides what NativeObject carries, it stores an object
 * index and the key of the related device. Both are fixed at construction and exposed read-only
 * through IExternalObject and IExternalDeviceLinkedObject.
 */
using JALBERIO.Common.Objects;
using System;
using JALBERIO.Common.Types;
using System.Drawing;
using JALBERIO.Utilities;
using JALBERIO.Common;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Items;
using System.Runtime.Serialization.Formatters.Binary;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Drawing;
using JALBERIO.FX.Objects.Items;
using global::System.Runtime.Serialization;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Objects
{
    [Serializable]
    public class ExternalObject : NativeObject, IExternalObject, IExternalDeviceLinkedObject
    {
        private int m_ObjIndex;
        private string m_DeviceKey;

        /// <summary>
        /// The icon comes before SwID, matching NativeObject's seven-argument constructor; only the
        /// device key and object index are kept by this class.
        /// </summary>
        public ExternalObject(String sName, String sDescription, Icon oIcon, String SwID, String sCategory, IFwDimension oFwDimension, short FwID, String sDeviceKey, int iObjIndex)
            : base(sName, sDescription, oIcon, SwID, sCategory, oFwDimension, FwID)
        {
            this.m_ObjIndex = iObjIndex;
            this.m_DeviceKey = sDeviceKey;
        }

        #region IExternalObject Members

        public int ObjectIndex
        {
            get { return this.m_ObjIndex; }
        }

        #endregion

        #region IExternalDeviceLinkedObject Members

        public string RelatedDeviceKey
        {
            get { return this.m_DeviceKey; }
        }

        #endregion
    }
}
