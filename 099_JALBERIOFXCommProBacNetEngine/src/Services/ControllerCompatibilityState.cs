/*
 * Pairs one controller with its application compatibility state. The controller is fixed at
 * construction. The state starts as Unknown and any holder of the object can overwrite it through
 * the State setter.
 */
using JALBERIO.CommPro.Compatibility;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    class ControllerCompatibilityState : IControllerCompatibilityState
    {
        private IController _controller;
        private AppCompatibleState _state;

        #region IControllerCompatibilityState Members

        public ControllerCompatibilityState(IController c)
        {
            _controller = c;
            _state = AppCompatibleState.Unknown;
        }

        public IController Controller
        {
            get { return _controller; }
        }

        public AppCompatibleState State
        {
            get {return _state; }
            set { _state = value; }
        }

        #endregion
    }
}
