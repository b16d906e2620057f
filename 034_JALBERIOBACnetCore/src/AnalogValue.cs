/*
 * Adds reliability, units, priority array, relinquish default and COV increment to the shared
 * ProfileObject properties for an analog value. It has no min/max present value or Flags, which
 * the analog input and output classes carry.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class AnalogValue : ProfileObject
    { 
        private Reliability _Reliability;
        private Units _Units;
        /// <summary>
        /// CoreGenerator fills this from o:AnalogValue/o:PriorityArray/ in AnalogValueValues.xml
        /// and creates the PriorityArray through its parameterless constructor, so that type must
        /// keep one.
        /// </summary>
        private PriorityArray _PriorityArray;
        private RelinquishDefault _RelinquishDefault;
        private COVIncrement _COVIncrement;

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
        public virtual COVIncrement COVIncrement
        {
            get { return this._COVIncrement; }
            set { this._COVIncrement = value; }
        }
    }
}
