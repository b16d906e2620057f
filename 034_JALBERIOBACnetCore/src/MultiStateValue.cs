/*
 * Adds the multistate value's own properties to the shared ProfileObject ones: reliability, number
 * of states, state texts, priority array and relinquish default, each a virtual get/set over a
 * private field. Its lower-cased class name, multistatevalue, is the label CoreGenerator maps to
 * MultistateValueValues.xml.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class MultiStateValue : ProfileObject
    { 
        private Reliability _Reliability;
        /// <summary>
        /// NumberOfStates and StateText are stored independently, and nothing here checks that the
        /// texts match the state count.
        /// </summary>
        private NumberOfStates _NumberOfStates;
        private StateText _StateText;
        private PriorityArray _PriorityArray;
        private RelinquishDefault _RelinquishDefault;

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
        public virtual NumberOfStates NumberOfStates
        {
            get { return this._NumberOfStates; }
            set { this._NumberOfStates = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual StateText StateText
        {
            get { return this._StateText; }
            set { this._StateText = value; }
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
    }
}
