/*
 * Wraps a led together with the conditions that drive it, per-table offset strings and a datapoint
 * index. Conditions are matched to an application source by SourceID, and Clone builds a copy
 * through the private copy constructor.
 */
namespace JALBERIO.FX.Displays.Leds
{
    using System;
    using System.Collections.Generic;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Compilers;
    using JALBERIO.Common.Displays.Leds;
    using JALBERIO.Utilities.Cloning;
    using JALBERIO.Utilities.Collections.Generics;


    [Serializable]
    public class ApplicationLed : IApplicationLed, System.ICloneable, ICompile, IDisplayCompilableItem
    {
        #region Private fields

        private ILed _led;
        private ObservableSet<ILedCondition> _associations;
        private Dictionary<eDBTableType, string> _offsets;
        private int _datapointIndex;

        #endregion

        /// <summary>
        /// The copy shares the same led and deep-clones the conditions. Neither the offsets nor the
        /// datapoint index are copied, so the copy starts with no offsets and Index 0.
        /// </summary>
        private ApplicationLed(ApplicationLed original)
        {
            this._led = original._led;
            this._associations = original._associations.Clone(eCloningMode.Deep);
            this._offsets = new Dictionary<eDBTableType, string>();
        }


        /// <summary>Internal c'tors. Use Factory to obtain instances</summary>
        /// <param name="led">Led to associate with the ApplicationLed</param>
        internal ApplicationLed(ILed led)
        {
            _led = led;
            _associations = new ObservableSet<ILedCondition>();
            _offsets = new Dictionary<eDBTableType, string>();
        }

        public string Name
        {
            get
            {
                // Reads through to the led, so Led must not be null.
                return _led.Name;
            }
        }

        public ILed Led
        {
            get { return _led; }
            set { _led = value; }
        }

        public ObservableSet<ILedCondition> LedConditions
        {
            get { return this._associations; }
            set
            {
                this._associations = value;
            }
        }

        public string GetOffset(eDBTableType type)
        {
            if (_offsets.ContainsKey(type))
                return _offsets[type];
            // "FFFF" is returned for any table type that has no offset set.
            return "FFFF";
        }

        public void SetOffset(eDBTableType type, string offset)
        {
            // Removing the old entry first lets Add replace it instead of throwing on a duplicate
            // key.
            if (_offsets.ContainsKey(type))
                _offsets.Remove(type);

            _offsets.Add(type, offset);
        }

        internal ILedCondition GetCondition(IApplicationSource source)
        {
            // Returns the first condition whose source has the same SourceID as the given one;
            // source must not be null.
            return _associations.Find(
                delegate(ILedCondition c) { 
                    return c.Source.SourceID == source.SourceID;
                });
        }

        public int Index
        {
            get
            {
                return _datapointIndex;
            }
            set
            {
                _datapointIndex = value;
            }
        }

        public object Clone()
        {
            return new ApplicationLed(this);
        }

    }
}
