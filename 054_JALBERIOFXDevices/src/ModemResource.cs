/*
 * Exposes a modem hardware resource as typed views over its parameter collection, each property
 * fetching one parameter by a two-character key. Keys "00" to "07" are used, with "02" served by
 * the BoudRate override.
 */
using System;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.Devices
{
    [Serializable]
    public class ModemResource :HwResource, IModemResource
    {
        /// <summary>
        /// The resource type is fixed to Modem; the name and parameters pass straight to
        /// HwResource.
        /// </summary>
        public ModemResource(string name, IParameters parameters) 
            : base(name,parameters, eResourceType.Modem)
        {            
        }
        /// <summary>
        /// Each getter looks its key up on every call, so it returns whatever the parameter
        /// collection holds under that key at that moment.
        /// </summary>
        public IParameter ModemType
        {
            get
            {
                return this.Parameters.GetItemByKey("00");
            }
        }
        public IParameter Dial
        {
            get
            {
                return this.Parameters.GetItemByKey("01");
            }
        }
        public IParameter RingNumbers
        {
            get
            {
                return this.Parameters.GetItemByKey("03");
            }
        }
        public IParameter NumberOfRetries
        {
            get
            {
                return this.Parameters.GetItemByKey("04");
            }
        }
        public IParameter AutoBaud
        {
            get
            {
                return this.Parameters.GetItemByKey("05");
            }
        }
        public IParameter InitString
        {
            get
            {
                return this.Parameters.GetItemByKey("06");
            }
        }
        public IParameter CardPin
        {
            get
            {
                return this.Parameters.GetItemByKey("07");
            }
        }

        /// <summary>
        /// Reads the same "00" parameter as ModemType, converted to float, so the export id follows
        /// whatever value that parameter holds.
        /// </summary>
        public override float ExportID
        {
            get
            {
                return this.Parameters.GetItemByKey("00").GetValue<float>();
            }
        }

        public override JALBERIO.Common.Services.IParameter BoudRate
        {
            get
            {
                return this.Parameters.GetItemByKey("02");
            }
        }
    }
}
