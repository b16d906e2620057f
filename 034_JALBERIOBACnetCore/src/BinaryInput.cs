/*
 * Describes a binary input as a ProfileObject subclass carrying five property holders, each a
 * BACnetProperty subclass reached through a virtual get/set pair. Every holder starts null and is
 * assigned by callers; the class itself creates and checks nothing.
 */
using System;

namespace JALBERIO.BACnet.Core
{
	[Serializable()]
	public class BinaryInput : ProfileObject
	{
        //# Codegen 1.00: Below is user modifiable section.

		///
		/// BACnetProperty Class
		///
		private InactiveText _InactiveText;
		private ActiveText _ActiveText;
		private Reliability _Reliability;
		private Polarity _Polarity;
		private Flags _Flags;

		public virtual InactiveText InactiveText { get { return _InactiveText; } set { _InactiveText = value; } }
		public virtual ActiveText ActiveText { get { return _ActiveText; } set { _ActiveText = value; } }
		public virtual Reliability Reliability { get { return _Reliability; } set { _Reliability = value; } }
		public virtual Polarity Polarity { get { return _Polarity; } set { _Polarity = value; } }
		public virtual Flags Flags { get { return _Flags; } set { _Flags = value; } }
        //# Codegen: End of user modifiable section.
	}
}
