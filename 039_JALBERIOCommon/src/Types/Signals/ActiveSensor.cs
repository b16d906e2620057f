/*
 * Analog signal type for active sensors that adds nothing to AnalogType and passes every
 * constructor argument straight through.
 */
using System;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Types.Signals
{
    [Serializable]
    public class ActiveSensor : AnalogType
    {
        internal ActiveSensor(string sID, byte fwID, string sensorName, eChannelDirection dir, double min, double max, string unit, int snvt) :
            base(sID, fwID, sensorName, dir, min, max, unit, snvt) { }
    }
}
