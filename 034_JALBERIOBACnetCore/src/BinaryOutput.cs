/*
 * Describes a binary output as a ProfileObject subclass with the same five holders as BinaryInput
 * plus PriorityArray and RelinquishDefault. Every field starts null and is set only through its
 * virtual property, and no logic relates the priority holders to the others.
 */
using System;

namespace JALBERIO.BACnet.Core
{
	[Serializable()]
	public class BinaryOutput : ProfileObject
	{
        //# Codegen 1.00: Below is user modifiable section.

		///
		/// BACnetProperty Class
		///
		private PriorityArray _PriorityArray;
		/// <summary>
		/// Holds a reference like every other field, so one holder assigned to two objects shows
		/// both of them the same Value.
		/// </summary>
		private RelinquishDefault _RelinquishDefault;
		private InactiveText _InactiveText;
		private ActiveText _ActiveText;
		private Reliability _Reliability;
		private Polarity _Polarity;
		private Flags _Flags;

		public virtual PriorityArray PriorityArray { get { return _PriorityArray; } set { _PriorityArray = value; } }
		public virtual RelinquishDefault RelinquishDefault { get { return _RelinquishDefault; } set { _RelinquishDefault = value; } }
		public virtual InactiveText InactiveText { get { return _InactiveText; } set { _InactiveText = value; } }
		public virtual ActiveText ActiveText { get { return _ActiveText; } set { _ActiveText = value; } }
		public virtual Reliability Reliability { get { return _Reliability; } set { _Reliability = value; } }
		public virtual Polarity Polarity { get { return _Polarity; } set { _Polarity = value; } }
		public virtual Flags Flags { get { return _Flags; } set { _Flags = value; } }
        //# Codegen: End of user modifiable section.
	}
}
