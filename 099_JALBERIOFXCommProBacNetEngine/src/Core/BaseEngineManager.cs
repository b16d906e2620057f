using System;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;

namespace JALBERIO.FXCommProBacNet.Engine.Core
{
	/// <summary>
	/// MarshalByRefObject means remote callers get a proxy to this instance.
	/// </summary>
	[Serializable]
	abstract class BaseEngineManager :MarshalByRefObject
	{
		protected Worker _worker;
		protected PollingManager _pollingManager;

		public BaseEngineManager(Worker w, PollingManager m)
		{
			this._worker = w;
			this._pollingManager = m;
		}

		/// <summary>
		/// Method used to keep the DLL alive forever!
		/// </summary>
		/// <see cref="MarshalByRefObject"/>
		/// <returns>null</returns>
		public override object InitializeLifetimeService()
		{
			//null means no expiration date to ckeat the DLL in the main Application.
			return null;
		}
	}
}
