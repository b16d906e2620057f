/*
 * Holds the analog input's own properties on top of the shared ProfileObject and BACnetObject
 * ones, each as a plain virtual get/set pair over a private field with no checks.
 * CoreGenerator.Generate creates one by reflection and fills every public property, inherited ones
 * included, from the XML found under the o:AnalogInput element.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class AnalogInput : ProfileObject
    { 
        /// <summary>
        /// Each field stays null until assigned, and CoreGenerator replaces it with a freshly built
        /// instance. Under [Serializable] the fields are stored by name, so renaming one changes
        /// the serialized form.
        /// </summary>
        private Reliability _Reliability;
        private Units _Units;
        private MinPresValue _MinPresValue;
        private MaxPresValue _MaxPresValue;
        private COVIncrement _COVIncrement;
        private Flags _Flags;

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual Reliability Reliability
        {
            get { return this._Reliability; }
            set { this._Reliability = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual Units Units
        {
            get { return this._Units; }
            set { this._Units = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual MinPresValue MinPresValue
        {
            get { return this._MinPresValue; }
            set { this._MinPresValue = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual MaxPresValue MaxPresValue
        {
            get { return this._MaxPresValue; }
            set { this._MaxPresValue = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual COVIncrement COVIncrement
        {
            get { return this._COVIncrement; }
            set { this._COVIncrement = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual Flags Flags
        {
            get { return this._Flags; }
            set { this._Flags = value; }
        }
    }
}
