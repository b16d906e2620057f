/*
 * Bit flags naming parts of an application, combined with bitwise OR; each named part owns one bit
 * from 0x0001 to 0x4000, and Complete (0x7fff) sets all fifteen.
 */
using System;

namespace JALBERIO.Common.Application
{
    [Flags]
    public enum ApplicationParts
	{
		None = 0x00,
		NetworkProfile = 0x01,
		ProtocolProfiles = 0x02,
		DeviceApplication = 0x04,
		SlavesApplication = 0x08,
		Displays = 0x10,
		AddressBook = 0x20,
		CommunicationParameters = 0x40,
		Events = 0x80,
		Trends = 0x0100,
		Web = 0x0200,
		Header = 0x0400,
		ExportStream = 0x0800,
		GraphicInfos = 0x1000,
        Connections = 0x2000,
        NetworkStructure = 0x4000,
		Complete = 0x7fff,
	}
}
