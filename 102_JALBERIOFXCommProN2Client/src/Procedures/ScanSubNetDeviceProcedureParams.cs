/*
 * Carries the inputs for ScanSubNetDeviceProcedure: the master device, the address and flag pairs,
 * the N2 interface and a separate scan timeout. The general timeout and retry count go to the
 * ProcedureParams base.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    class ScanSubNetDeviceProcedureParams : ProcedureParams
    {

        private IFxMasterDevice _masterDev;
        /// <summary>
        /// Each pair holds a device address and whether to scan it (true) or disconnect it (false).
        /// The list is stored by reference.
        /// </summary>
        private List<KeyValuePair<int, bool>> _AddressesList;
        private IN2NetworkInterface _n2Interface;
        private int _ScanTimeOut;
        /// <summary>
        /// This constructor leaves the scan timeout at 0 and takes the general timeout from the
        /// parameterless base constructor.
        /// </summary>
        public ScanSubNetDeviceProcedureParams(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AddressesList, IN2NetworkInterface iface)
            : base()
        {
            _n2Interface = iface;
            _masterDev = masterDev;
            _AddressesList = AddressesList;
        }
        public ScanSubNetDeviceProcedureParams(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AddressesList, IN2NetworkInterface iface, int Timeout, int ScanTimeOut)
            : base(Timeout)
        {
            // The timeout goes both to the base constructor and directly to the inherited field.
            _timeout = Timeout;
            _n2Interface = iface;
            _masterDev = masterDev;
            _ScanTimeOut = ScanTimeOut;
            _AddressesList = AddressesList;
        }
        /// <summary>
        /// NumberOfRetries goes only to the base. ScanSubNetDeviceProcedure reads the timeout and
        /// scan timeout but not the retry count.
        /// </summary>
        public ScanSubNetDeviceProcedureParams(IFxMasterDevice masterDev, List<KeyValuePair<int, bool>> AddressesList, IN2NetworkInterface iface, int Timeout, int NumberOfRetries, int ScanTimeOut)
            : base(Timeout, NumberOfRetries)
        {
            _timeout = Timeout;
            _n2Interface = iface;
            _masterDev = masterDev;
            _ScanTimeOut = ScanTimeOut;
            _AddressesList = AddressesList;
        }

        public IFxMasterDevice MasterDevice
        {
            get
            {
                return _masterDev;
            }
        }

        public List<KeyValuePair<int, bool>> AddressesList
        {
            get
            {
                return _AddressesList;
            }
        }

        public IN2NetworkInterface N2Interface
        {
            get
            {
                return _n2Interface;
            }
        }

        /// <summary>
        /// Kept apart from Timeout, and passed with it to AddPassThroughDeviceByAddress for each
        /// address that is flagged for scanning.
        /// </summary>
        public int ScanTimeOut
        {
            get
            {
                return _ScanTimeOut;
            }
        }

    }
}
