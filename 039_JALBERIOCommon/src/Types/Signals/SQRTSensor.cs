/*
 * An ActiveSensor variant that SignalsManager builds for the "SQRT" subcategory; its constructor
 * passes every argument to the base.
 */
using System;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Types.Signals
{
	[Serializable]
	public class SQRTSensor : ActiveSensor
	{
		internal SQRTSensor(string sID, byte fwID, string sensorName, eChannelDirection dir, double min, double max, string unit, int snvt) : base(sID, fwID, sensorName, dir, min, max, unit, snvt)
		{
		}

	}
}
