/*
 * Top of the chain device, points, attributes, bindings; only Name can be set, while address, type
 * and points are get-only.
 */
using System;
using System.Collections.ObjectModel;

namespace JALBERIO.Common.Devices.Iom
{
	public interface IIomDevice
	{
		String Name { get; set; }

		String Address { get; }

		String DeviceType { get; }

		Collection<IIomDevPoint> Points { get; }
	}
}
