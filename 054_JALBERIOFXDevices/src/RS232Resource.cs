using System;
using JALBERIO.Common.Services;
using JALBERIO.Common.Resources;

namespace JALBERIO.FX.Devices
{
    /// <summary>
    /// Serial port hardware resource. Its settings are parameters keyed "00" to "04": baud rate,
    /// flow control, stop bits, data bits and parity, in that order.
    /// </summary>
    [Serializable]
    public class RS232Resource : HwResource, IRS232Resource
    {
        private const float EXPORT_ID = 3f;

        public RS232Resource(string name, IParameters parameters)
            : base(name, parameters, eResourceType.RS232)
        {

        }

        #region IRS232Resource Members
        /// <summary>
        /// Gets the boud rate parameter
        /// </summary>
        public IParameter BaudRate
        {
            get { return this.Parameters.GetItemByKey("00"); }
        }

        /// <summary>
        /// Gets the flow control
        /// </summary>
        public IParameter FlowControl
        {
            get { return this.Parameters.GetItemByKey("01"); }
        }

        /// <summary>
        /// Gets the stop bits
        /// </summary>
        public IParameter StopBits
        {
            get { return this.Parameters.GetItemByKey("02"); }
        }

        /// <summary>
        /// Gets the data bits
        /// </summary>
        public IParameter DataBits
        {
            get { return this.Parameters.GetItemByKey("03"); }
        }

        /// <summary>
        /// Gets the parity check
        /// </summary>
        public IParameter Parity
        {
            get { return this.Parameters.GetItemByKey("04"); }
        }

        #endregion

        /// <summary>
        /// Returns a float representing the RS232 resource
        /// </summary>
        public override float ExportID
        {
            // Fixed export identifier shared by every RS232 resource.
            get { return EXPORT_ID; }
        }

        /// <summary>
        /// Returns the same "00" parameter as BaudRate, under the member name the base class
        /// declares.
        /// </summary>
        public override IParameter BoudRate
        {
            get { return this.Parameters.GetItemByKey("00"); }
        }
    }
}
