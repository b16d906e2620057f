namespace JALBERIO.FX.Displays.Leds
{
    using System;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Leds;
    using JALBERIO.Utilities;
    using JALBERIO.Utilities.Cloning;
    using JALBERIO.Utilities.Collections.Generics;
    using JALBERIO.Utilities.Generics;

    /// <summary>This class represents the concrete implementation of a 'ILedCondition'</summary>
    [Serializable]
    public class LedCondition : ILedCondition, System.ICloneable
    {
        #region Private fields
        private IApplicationSource _source;
        private ObservableSet<ILedConditionMode> _blinkingModes;

        #endregion

        /// <summary>
        /// The source is shared. The modes are cloned with ShallowContained, unlike the Deeper mode
        /// ApplicationLed uses for its conditions.
        /// </summary>
        private LedCondition(LedCondition original)
        {
            this._source = original._source;
            this._blinkingModes = original._blinkingModes.Clone(eCloningMode.Deep);
        }

        #region C'tors
        /// <summary>Internal c'tors. Use Factory to obtain instances</summary>
        /// <param name="source"></param>
        internal LedCondition(IApplicationSource source, ObservableSet<ILedConditionMode> bModes)
        {
            // bModes is stored as given, not copied, so the caller's set and this condition share
            // changes.
            _source = source;
            _blinkingModes = bModes;
        }
        #endregion

        #region Public methods

        public string Name
        {
            get
            {
                // Throws if Source is null.
                return "Associated to: " + _source.CompleteName;
            }
        }


        /// <summary>Gets or sets the ApplicationSource associated to the condition</summary>
        /// <value>The ApplicationSource</value>
        public IApplicationSource Source
        {
            get { return _source; }
            set { _source = value; }
        }

        /// <summary>Gets or sets the 'IList' of blinking modes for the condition</summary>
        /// <value>The 'IList' of 'ILedConditionMode's</value>
        /// <seealso cref="ILedConditionMode"/>
        public ObservableSet<ILedConditionMode> BlinkingModes
        {
            get { return _blinkingModes; }
            set { _blinkingModes = value; }
        }

        /// <summary>
        /// Returns the first mode whose state Value equals stateID, or null when no state matches.
        /// </summary>
        internal ILedConditionMode GetBlinkingMode(int stateID)
        {
            ILedConditionMode bm = _blinkingModes.Find(
                delegate(ILedConditionMode condMode) { return condMode.State.Value == stateID; });
            return bm;
        }
        #endregion

        public object Clone()
        {
            return new LedCondition(this);
        }
    }
}
