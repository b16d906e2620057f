/*
 * Describes one I/O-module hardware model: its identity strings, its physical channels and the
 * object templates it supports. The constructor stores the channel list, wraps the templates in a
 * read-only list and then counts the channels by direction and type once. The count properties and
 * Validate read these cached numbers rather than rescanning the channels. GetIOMEquivalentObject
 * maps an identifier to the first supported template that lists it as replaceable.
 */
using System;
using System.Linq;

using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Devices.IOMs
{
    [Serializable]
    internal class IOMDeviceModel : IIOMModel
    {
        private string m_Model;
        private string m_FwVersion;
        private string m_AppId;
        private int m_UIs=0;
        private int m_DIs=0;
        private int m_AOs=0;
        private int m_DOs=0;
        private IReadOnlyList<IChannel> m_Channels;
        private IReadOnlyList<IIOMObjectTemplate> m_Objects;        

        public IOMDeviceModel(String model, string sFwVersion, string sAppId, IReadOnlyList<IChannel> oChannels, System.Collections.Generic.IEnumerable<IIOMObjectTemplate> oObjects)
        {
            m_Model = model;
            m_FwVersion = sFwVersion;
            m_AppId = sAppId;
            m_Channels = oChannels;
            // The templates go into a new ReadOnlyList, while the channel list is stored as given.
            m_Objects = new ReadOnlyList<IIOMObjectTemplate>(oObjects);


            // Must run after m_Channels is assigned, since the counts are taken from it.
            pLoadChannelsNumbers();
        }

   
        /// <summary>
        /// Counts only four direction and type pairings; a channel with any other pairing adds to
        /// NumberOfPhisicalChannels but to none of these counts.
        /// </summary>
        private void pLoadChannelsNumbers()
        {            
            //get numbers of phisycal IO
            m_UIs = m_Channels.FindAll(ch => ch.ChannelDirection == eChannelDirection.Input
                && ch.ChannelType == eChannelType.Universal).Count;
            m_DIs = m_Channels.FindAll(ch => ch.ChannelDirection == eChannelDirection.Input
                && ch.ChannelType == eChannelType.Digital).Count;
            m_AOs = m_Channels.FindAll(ch => ch.ChannelDirection == eChannelDirection.Output
                && ch.ChannelType == eChannelType.Analog).Count;
            m_DOs = m_Channels.FindAll(ch => ch.ChannelDirection == eChannelDirection.Output
                && ch.ChannelType == eChannelType.Digital).Count;
        }


        /// <summary>
        /// The id is upper-cased before the lookup, so a null id throws. Templates are scanned in
        /// list order and the first whose ReplaceableObjects contains the id wins; null is returned
        /// when none does.
        /// </summary>
        public IIOMObjectTemplate GetIOMEquivalentObject(string swId)
        {
            IIOMObjectTemplate found= null;
            swId = swId.ToUpper();
            foreach(var supportedObj in this.m_Objects)
            {
                if(supportedObj.ReplaceableObjects.Contains(swId))
                {
                    found = supportedObj;
                    break;
                }
            }
            return found;
        }

        #region IIOMModel Members

        public IReadOnlyList<IIOMObjectTemplate> SupportedObjects
        {
            get { return m_Objects; }
        }

        public string Model
        {
            get { return m_Model; }
        }

        public IReadOnlyList<IChannel> SupportedChannels
        {
            get { return m_Channels; }
        }

        public string FwVersion
        {
            get { return m_FwVersion; }
        }

        public string ApplicationID
        {
            get { return m_AppId; }
        }

        public int NumberOfPhisicalChannels
        {
            get { return m_Channels.Count; }
        }

        public int NumberOfUniversalInputs
        {
            get { return m_UIs; }
        }

        public int NumberOfDigitalInput
        {
            get { return m_DIs; }
        }

        public int NumberOfAnalogOutput
        {
            get { return m_AOs; }
        }

        public int NumberOfDigitalOutput
        {
            get { return m_DOs; }
        }

        /// <summary>
        /// Outputs and analog inputs are checked against their own counts, but digital inputs only
        /// through the combined check, so spare universal inputs can take digital ones. With 4
        /// universal and 2 digital inputs, requiredAI 1 and requiredDI 5 passes (1 &lt;= 4, 6 &lt;=
        /// 6), while requiredAI 3 and requiredDI 4 fails because 7 &gt; 6.
        /// </summary>
        public bool Validate(int requiredAI, int requiredDI, int requiredAO, int requiredDO)
        {
            // validate all configured io
            if (requiredAO > m_AOs)
                return false;
            if (requiredDO > m_DOs)
                return false;
            if (requiredAI > m_UIs)
                return false;
            //with the universal input is possible to have all input as UI (no binary)
            if (requiredAI + requiredDI > this.NumberOfUniversalInputs + this.NumberOfDigitalInput)
                return false;
            return true;
        }
        #endregion


        public override string ToString()
        {
            return this.m_Model;
        }
    }
}
