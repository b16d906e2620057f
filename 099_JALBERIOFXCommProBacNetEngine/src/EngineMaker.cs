/*
 * Factory that builds a new Core.EngineManager on each MakeEngine call and returns it as
 * IEngineManager.
 */
using JALBERIO.BACnet.Core;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.Utilities.Tracer;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.Services;

namespace JALBERIO.FXCommProBacNet.Engine
{
    public class EngineMaker : IEngineMaker
    {
        /// <summary>
        /// Keeps only the most recently made engine, and each call replaces it.
        /// </summary>
        private IEngineManager _iengineManager = null;

        /// <summary>
        /// Virtual, so a subclass can return another engine implementation.
        /// </summary>
        public virtual IEngineManager MakeEngine()
        {
            _iengineManager = new Core.EngineManager();
            return _iengineManager;
        }
    }
}
