/*
 * Subscribes a device to five server events (download completion, file read and write completion,
 * and two progress events) and removes them again. The _bAllEventsEnabled flag records whether the
 * handlers are attached. Enable and disable can therefore each be called repeatedly, and only the
 * first call after a state change acts.
 */
using Wrap = WelviLia;

namespace JALBERIO.Network.LON.LoomWrapper
{
	public partial class LoomNetworkDevice
	{
		/// <summary>
		/// The server events every device listens to while it lives: completion of downloads and
		/// file transfers, and their progress.
		/// </summary>
		private void _enableAlwaysOnEvents()
		{
			// Without this check, a second call would attach every handler again and each event
			// would reach the device twice.
			if(_bAllEventsEnabled)
				return;
			Wrap.BelraVexObjectsServer server=loomServer;
			server.EndAsyncDownload+=new Wrap.__BelraVexObjectsServer_EndAsyncDownloadEventHandler(loomServer_EndAsyncDownload);
			server.EndAsynchronousReadFile+=new Wrap.__BelraVexObjectsServer_EndAsynchronousReadFileEventHandler(loomServer_EndAsynchronousReadFile);
			server.EndAsynchronousWriteFile+=new Wrap.__BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler(loomServer_EndAsynchronousWriteFile);
			server.AdvancementEx+=new Wrap.__BelraVexObjectsServer_AdvancementExEventHandler(loomServer_Advancement);
			server.FileTransferAdvancementEx+=new Wrap.__BelraVexObjectsServer_FileTransferAdvancementExEventHandler(loomServer_FileTransferAdvancement);
			_bAllEventsEnabled=true;
		}

		private void _disableAlwaysOnEvents()
		{
			// Removal uses fresh delegate objects; this works because delegates with the same
			// target and method compare equal. With loomServer null, nothing is detached and the
			// flag stays set.
			if(!_bAllEventsEnabled||loomServer==null)
				return;
			Wrap.BelraVexObjectsServer server=loomServer;
			server.EndAsyncDownload-=new Wrap.__BelraVexObjectsServer_EndAsyncDownloadEventHandler(loomServer_EndAsyncDownload);
			server.EndAsynchronousReadFile-=new Wrap.__BelraVexObjectsServer_EndAsynchronousReadFileEventHandler(loomServer_EndAsynchronousReadFile);
			server.EndAsynchronousWriteFile-=new Wrap.__BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler(loomServer_EndAsynchronousWriteFile);
			server.AdvancementEx-=new Wrap.__BelraVexObjectsServer_AdvancementExEventHandler(loomServer_Advancement);
			server.FileTransferAdvancementEx-=new Wrap.__BelraVexObjectsServer_FileTransferAdvancementExEventHandler(loomServer_FileTransferAdvancement);
			_bAllEventsEnabled=false;
		}
	}
}
