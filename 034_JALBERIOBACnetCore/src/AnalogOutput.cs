/*
 * Holds the analog output's own properties on top of the ProfileObject and BACnetObject ones;
 * unlike AnalogInput, these include PriorityArray and RelinquishDefault. Each property is a
 * virtual get/set over a private field with no checks, so null is accepted and a derived class may
 * override any accessor.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class AnalogOutput : ProfileObject
    {
        /// <summary>
        /// CoreGenerator builds its XPath from the concrete type name and the property name, so
        /// this value is read from o:AnalogOutput/o:PriorityArray/ in AnalogOutputValues.xml, and
        /// renaming the property moves that lookup.
        /// </summary>
        private PriorityArray _PriorityArray;
        private RelinquishDefault _RelinquishDefault;
        private Reliability _Reliability;
        private Units _Units;
        private MinPresValue _MinPresValue;
        private MaxPresValue _MaxPresValue;
        private COVIncrement _COVIncrement;
        /// <summary>
        /// Flags is separate from the StatusFlags inherited from ProfileObject; each gets its own
        /// XML node, o:AnalogOutput/o:Flags/ and o:AnalogOutput/o:StatusFlags/.
        /// </summary>
        private Flags _Flags;

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual PriorityArray PriorityArray
        {
            get { return this._PriorityArray; }
            set { this._PriorityArray = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual RelinquishDefault RelinquishDefault
        {
            get { return this._RelinquishDefault; }
            set { this._RelinquishDefault = value; }
        }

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
