using System.Collections.Generic;
using System.Collections;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
	/// <summary>
	/// Serialization Information about a device.
	/// </summary>
	public class DeviceSerializationInfo
	{
		
		string _name = string.Empty;
        /// <summary>
        /// The 32 bits hold one flag per SerializationResult value. A code of 32 or more makes Set
        /// throw ArgumentOutOfRangeException.
        /// </summary>
        private BitArray _deviceReportCodes = new BitArray(32);

        // To save bit-array data.
        List<SerializationResult> _reportCodes = new List<SerializationResult>();

		/// <summary>
		/// Device Serialization Information.
		/// </summary>
		/// <param name="name">Name of the device.</param>
		public DeviceSerializationInfo(string name)
		{
			_name = name;
            _deviceReportCodes.SetAll(false);
		}

		internal void SetReportCode(SerializationResult code)
		{
            // The bit records which codes have occurred, while the list keeps every occurrence in
            // order, including repeats.
            _deviceReportCodes.Set((int)code, true);
            _reportCodes.Add(code);
		}

		/// <summary>
		/// Name of the device.
		/// </summary>
		public string Name
		{
			get { return _name; }
		}

		/// <summary>
		/// SerializationResult collection for this device.
		/// </summary>
        public List<SerializationResult> ReportCodes
        {
            get { return _reportCodes; }
            set { _reportCodes = value; }
        }

	}
}
