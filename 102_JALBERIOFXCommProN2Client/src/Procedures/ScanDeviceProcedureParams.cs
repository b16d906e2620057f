/*
 * Bundles the address list and N2 interface for ScanDeviceProcedure, and passes the timeout and
 * retry count to the ProcedureParams base.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    class ScanDeviceProcedureParams : ProcedureParams
    {

        private List<int> _addresses2scan;
        private IN2NetworkInterface _n2Interface;

        /// <summary>
        /// This constructor does not set the timeout here, so it keeps whatever the parameterless
        /// base constructor gives it.
        /// </summary>
        public ScanDeviceProcedureParams(List<int> addresses2scan, IN2NetworkInterface iface) : base()
        {
            // The caller's list object itself is stored, so later changes to it are seen by the
            // scan.
            _addresses2scan = addresses2scan;
            _n2Interface = iface;
        }
        public ScanDeviceProcedureParams(List<int> addresses2scan, IN2NetworkInterface iface, int Timeout)
            : base(Timeout)
        {
            _timeout = Timeout;
            _addresses2scan = addresses2scan;
            _n2Interface = iface;
        }
        /// <summary>
        /// NumberOfRetries only reaches the base class. ScanDeviceProcedure reads only the timeout.
        /// </summary>
        public ScanDeviceProcedureParams(List<int> addresses2scan, IN2NetworkInterface iface, int Timeout, int NumberOfRetries)
            : base(Timeout, NumberOfRetries)
        {
            _timeout = Timeout;
            _addresses2scan = addresses2scan;
            _n2Interface = iface;
        }

        public List<int>  N2AddressesToScan
        {
            get
            {
                return _addresses2scan;
            }
        }

        public IN2NetworkInterface N2Interface
        {
            get
            {
                return _n2Interface;
            }
        }
    }
}
