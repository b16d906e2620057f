/*
 * A device point named by short name and description, holding its attributes in a get-only
 * Collection.
 */
using System;
using System.Collections.ObjectModel;

namespace JALBERIO.Common.Devices.Iom
{
	public interface IIomDevPoint
	{
		String ShortName { get; }

		String Description { get; }

		Collection<IIomDevAttribute> Attributes { get; }
	}
}
