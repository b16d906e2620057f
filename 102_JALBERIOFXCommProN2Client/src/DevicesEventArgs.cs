/*
 * Hands event handlers a list of N2 devices plus a flag marking whether they are subnet devices.
 * The one-argument constructor sets the flag to false. The list reference is stored as given, so
 * later changes its owner makes to that list show through Devices.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    public class DevicesEventArgs : EventArgs
    {
        private List<IN2Device> _devices;
        private bool _SubNetDevices;

        public DevicesEventArgs(List<IN2Device> devices)
        {
            _devices = devices;
            _SubNetDevices = false;
        }
        public DevicesEventArgs(List<IN2Device> devices, bool SubNetDevices)
        {
            _devices = devices;
            _SubNetDevices = SubNetDevices;
        }
        public List<IN2Device> Devices
        {
            get
            {
                return _devices;
            }
        }
        public bool SubNetDevices
        {
            get
            {
                return _SubNetDevices;
            }
        }
    }
}
