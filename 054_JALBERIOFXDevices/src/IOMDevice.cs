/*
 * A local bus device tied to an IOM model. ApplicationId and FwVersion are read through from the
 * model on each access rather than copied.
 */
using System;

namespace JALBERIO.FX.Devices
{
    [Serializable()]
    public class IOMDevice : LocalBusDevice, JALBERIO.Common.Devices.IOMs.IIOMDevice
    {
        JALBERIO.Common.Devices.IOMs.IIOMModel m_Model;

        public IOMDevice(string sName, string sKey, JALBERIO.Common.Devices.IOMs.IIOMModel oModel)
            : base (sName, sKey)
        {
            m_Model = oModel;
        }

        #region IIOMDevice Members

        public string ApplicationId
        {
            // Reading this or FwVersion throws a NullReferenceException if the device was built
            // with a null model.
            get { return m_Model.ApplicationID; }
        }        

        public string FwVersion
        {
            get { return m_Model.FwVersion; }
        }

        public JALBERIO.Common.Devices.IOMs.IIOMModel Model
        {
            get { return m_Model; }
        }

        #endregion
    }
}
