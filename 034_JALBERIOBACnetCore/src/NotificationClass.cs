/*
 * Describes a notification class as a BACnetObject subclass with four property holders behind
 * virtual get/set pairs, all starting null. The class number sits in a NotificationClassProperty
 * holder, because C# forbids a member named after its enclosing type.
 */
using System;

namespace JALBERIO.BACnet.Core
{
	[Serializable()]
	public class NotificationClass : BACnetObject
	{
        //# Codegen 1.00: Below is user modifiable section.

		///
		/// BACnetProperty Class
		///
		private NotificationClassProperty _NotificationClassProperty;
		private Priority _Priority;
		private AckRequired _AckRequired;
		private RecipientList _RecipientList;

		public virtual NotificationClassProperty NotificationClassProperty { get { return _NotificationClassProperty; } set { _NotificationClassProperty = value; } }
		public virtual Priority Priority { get { return _Priority; } set { _Priority = value; } }
		public virtual AckRequired AckRequired { get { return _AckRequired; } set { _AckRequired = value; } }
		public virtual RecipientList RecipientList { get { return _RecipientList; } set { _RecipientList = value; } }
        //# Codegen: End of user modifiable section.
	}
}
