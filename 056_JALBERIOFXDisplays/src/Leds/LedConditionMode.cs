using System;

namespace JALBERIO.FX.Displays.Leds
{
    using JALBERIO.Common.Displays.Leds;
    using JALBERIO.Common.Types;
    using JALBERIO.Utilities.Generics;

    /// <summary>This class represents the concrete implementation of a 'ILedConditionMode'</summary>
    [Serializable]
    public class LedConditionMode : ILedConditionMode, ICloneable
    {
        #region Private fields
        private IState _status;
        private IBlinkingMode _blinkingMode;

        #endregion

        /// <summary>
        /// This copy constructor is public, unlike the private ones in the other classes. Both
        /// state and blinking mode references are shared with the original.
        /// </summary>
        public LedConditionMode(LedConditionMode original)
        {
            this._status = original._status;
            this._blinkingMode = original._blinkingMode;
        }



        #region C'tors
        /// <summary>Internal c'tors. Use Factory to obtain instances</summary>
        /// <param name="status">The status</param>
        /// <param name="bMode">The 'IBlinkingMode' element</param>
        internal LedConditionMode(IState status, IBlinkingMode bMode)
        {
            _status = status;
            _blinkingMode = bMode;
        }
        #endregion

        /// <summary>Gets the state</summary>
        /// <value>The state</value>
        public IState State
        {
            get { return _status; }
            set { _status = value;  }
        }
        
        /// <summary>Gets the blinking mode</summary>
        /// <value>The 'IBlinkingMode' element</value>
        public IBlinkingMode BlinkingMode
        {
            get { return _blinkingMode; }
            set { _blinkingMode = value; }
        }

        /// <summary>Gets a string representation for the item
        /// <para>PRIVATE: property valuable only for debugging</para></summary>
        public override string ToString()
        {
            // Throws if either the state or the blinking mode is null.
            return "(" + _status.Name + ", " + this.BlinkingMode.Description + ")";
        }

        public object Clone()
        {
            // The copy is shallow: changing the shared state or blinking mode objects affects both
            // instances.
            return new LedConditionMode(this);
        }
    }
}
