/*
 * Adds the binary value's own properties to the shared ProfileObject ones: reliability, the
 * inactive and active values with their texts, and the priority array with its relinquish default.
 * Each is a virtual get/set over a private field with no links between them, so nothing here keeps
 * InactiveValue and ActiveValue distinct or ties a text to its value.
 */
using System;

namespace JALBERIO.BACnet.Core
{
    [Serializable()]
    public class BinaryValue : ProfileObject
    { 
        private Reliability _Reliability;
        /// <summary>
        /// CoreGenerator reads these from o:BinaryValue/o:InactiveValue/,
        /// o:BinaryValue/o:ActiveValue/ and so on in BinaryValueValues.xml, keyed by property name,
        /// so the names must match the XML elements.
        /// </summary>
        private InactiveValue _InactiveValue;
        private ActiveValue _ActiveValue;
        private InactiveText _InactiveText;
        private ActiveText _ActiveText;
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
        public virtual InactiveValue InactiveValue
        {
            get { return this._InactiveValue; }
            set { this._InactiveValue = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ActiveValue ActiveValue
        {
            get { return this._ActiveValue; }
            set { this._ActiveValue = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual InactiveText InactiveText
        {
            get { return this._InactiveText; }
            set { this._InactiveText = value; }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public virtual ActiveText ActiveText
        {
            get { return this._ActiveText; }
            set { this._ActiveText = value; }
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
