/*
 * Identifies an object instance by Name and SwId; IComparable lets instances be ordered.
 */
using System;

namespace JALBERIO.Common.Application
{
    public interface IObjectInstance : IComparable
	{
		string Name { get; }

		string SwId { get; }
	}
}
