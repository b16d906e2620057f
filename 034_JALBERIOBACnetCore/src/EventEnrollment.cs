/*
 * Describes an event enrollment as a BACnetObject subclass holding twelve property holders, each a
 * BACnetProperty subclass behind a virtual get/set pair. All fields start null and are only
 * assigned by callers. The class neither creates holders nor checks their values, so any
 * consistency between EventType, EventParameters and EventEnable rests on the code that fills
 * them.
 */
using System;

namespace JALBERIO.BACnet.Core
{
	[Serializable()]
	public class EventEnrollment : BACnetObject
	{
        //# Codegen 1.00: Below is user modifiable section.
		///
		/// BACnetProperty Class
		///
		private EventType _EventType;
		private NotifyType _NotifyType;
		private EventParameters _EventParameters;
		private ObjectPropertyReference _ObjectPropertyReference;
		private EventState _EventState;
		private EventEnable _EventEnable;
		private AckedTransition _AckedTransition;
		/// <summary>
		/// Typed as the NotificationClassProperty holder, not the NotificationClass object.
		/// NotificationClass exposes the same holder type, so one instance can be shared between
		/// both objects.
		/// </summary>
		private NotificationClassProperty _NotificationClassProperty;
		private EventTimeStamps _EventTimeStamps;
		private EventId _EventId;
		private EventFlags _EventFlags;
		/// <summary>
		/// Typed as the generic Spare holder and exposed under the name Spare3.
		/// </summary>
		private Spare _Spare3;

		public virtual EventType EventType { get { return _EventType; } set { _EventType = value; } }
		public virtual NotifyType NotifyType { get { return _NotifyType; } set { _NotifyType = value; } }
		public virtual EventParameters EventParameters { get { return _EventParameters; } set { _EventParameters = value; } }
		public virtual ObjectPropertyReference ObjectPropertyReference { get { return _ObjectPropertyReference; } set { _ObjectPropertyReference = value; } }
		public virtual EventState EventState { get { return _EventState; } set { _EventState = value; } }
		public virtual EventEnable EventEnable { get { return _EventEnable; } set { _EventEnable = value; } }
		public virtual AckedTransition AckedTransition { get { return _AckedTransition; } set { _AckedTransition = value; } }
		public virtual NotificationClassProperty NotificationClassProperty { get { return _NotificationClassProperty; } set { _NotificationClassProperty = value; } }
		public virtual EventTimeStamps EventTimeStamps { get { return _EventTimeStamps; } set { _EventTimeStamps = value; } }
		public virtual EventId EventId { get { return _EventId; } set { _EventId = value; } }
		public virtual EventFlags EventFlags { get { return _EventFlags; } set { _EventFlags = value; } }
		public virtual Spare Spare3 { get { return _Spare3; } set { _Spare3 = value; } }
        //# Codegen: End of user modifiable section.
	}
}
