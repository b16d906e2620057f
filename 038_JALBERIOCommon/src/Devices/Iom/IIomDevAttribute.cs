/*
 * Describes a device attribute by name, description and key, with its bindings held in a get-only
 * Collection.
 */
using System;
using System.Collections.ObjectModel;

namespace JALBERIO.Common.Devices.Iom
{
	public interface IIomDevAttribute
	{
		String Name { get; }

		String Description { get; }

		String Key { get; }

		Collection<IIomDevAttBinding> Bindings { get; }
	}
}
