/*
 * Subtype of ActiveSensor with no added behavior; its internal constructor forwards every
 * argument, so only this assembly creates instances.
 */
using System;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Types.Signals
{
    [Serializable]
    public class SuppressionSensor : ActiveSensor
    {
        internal SuppressionSensor(string sID, byte fwID, string sensorName, eChannelDirection dir, double min, double max, string unit, int snvt) :
            base(sID, fwID, sensorName, dir, min, max, unit, snvt) { }
    }
}
