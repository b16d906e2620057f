/*
 * Combinable interface option flags, for example DIAL_UP | IS_CONNECTED = 3.
 */
using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{	
	[Flags]
	public enum NetworkInterfaceOption
	{	
		DIAL_UP          = 1,
		IS_CONNECTED     = 2,
	}
}
