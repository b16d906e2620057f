using System;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Types.Signals
{
    /// <summary>
    /// Analog signal type for passive sensors: the catalogue gives the sensor's coefficients in
    /// index order.
    /// </summary>
    [Serializable]
    public class PassiveSensor : AnalogType
    {
        double[] _coefs;

        internal PassiveSensor(string sID, byte fwID, string sensorName, eChannelDirection dir, double min, double max, string unit, int snvt, double[] coefs) :
            base(sID, fwID, sensorName, dir, min, max, unit, snvt)
        {
            _coefs = coefs;
        }

        public double[] SensorCoefs
        {
            get { return _coefs; }
        }
    }
}
