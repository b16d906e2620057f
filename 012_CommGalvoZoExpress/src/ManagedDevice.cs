/*
 * Mutable per-device record that Engine keeps: the network device, whether it was explored, its
 * open plug-in and that plug-in's info.
 */
using JALBERIO.Network;
using JALBERIO.PlugIns.LON;

namespace CommGalvoZoExpress
{
	public class ManagedDevice
	{
		public INetworkDevice		device;
		public bool						bExplored;
		public ILonPlugIn				plugIn;
		public ILonPlugInInfo			plugInInfo;
		public int						iconIndex;
	}
}
