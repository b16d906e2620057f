/*
 * Bit flags for scheduler kinds; WeekOccupancy | Calendar is 1 | 4 = 5, and None (0) sets no bit.
 */
using System;

namespace JALBERIO.Common.Devices
{
	[Flags]
	public enum SchedulersSupporting
	{
		None = 0,
		WeekOccupancy = 1 << 0,
		OnOff = 1 << 1,
		Calendar = 1 << 2
	}
}
