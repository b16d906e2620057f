/*
 * Wraps single BACnet properties in small classes whose constructors preset a starting value and
 * link flags. Item properties either start at a marker value or are flagged as explicit and
 * mandatory links. Object properties hold another FX object: assigning it copies its identifier
 * into Value and its type into ObjType, and IFXBACnetAssociableProperty reports whether a link
 * exists and whether one is required. SwPresentValue is a present value that also carries a
 * Commandable flag, reachable only through its interface.
 */
using System;
using System.Xml.Serialization;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Profiles.BACnet
{
	#region propety classes

	[SerializableAttribute]
	public class Polarity : FXBACnetItemProperty
	{
		public Polarity(BACnetProperty	bacnetProp) : base(bacnetProp)
		{
			// Starts at the UNDEFINED_VALUE marker until a real value is assigned.
			Value.Value = UNDEFINED_VALUE;
		}
	}

	[SerializableAttribute]
	public class OutOfService : FXBACnetItemProperty
	{
		public OutOfService(BACnetProperty	 bacnetProp)
			: base(bacnetProp)
		{
			Value.Value = UNDEFINED_VALUE;
		}
	}

	[SerializableAttribute]
	public class PresentValue : FXBACnetItemProperty
	{
		public PresentValue(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{
			// Explicit and mandatory link; WeeklySchedule uses the same pair.
			_isExplicitLink = true;
			_isMandatoryLink = true;
		}
	}

	[SerializableAttribute]
	public class DateList : FXBACnetItemProperty
	{
		public DateList(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{
			// Explicit but optional link, unlike PresentValue and WeeklySchedule.
			_isExplicitLink = true;
			_isMandatoryLink = false;
		}
	}

	[SerializableAttribute]
	public class OnForcing : FXBACnetItemProperty
	{
		public OnForcing(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{
		}
	}

	[SerializableAttribute]
	public class OffForcing : FXBACnetItemProperty
	{
		public OffForcing(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{
		}
	}

	[SerializableAttribute]
	public class WeeklySchedule : FXBACnetItemProperty
	{
		public WeeklySchedule(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{
			_isExplicitLink = true;
			_isMandatoryLink = true;
		}
	}

	[SerializableAttribute]
	public class ExceptionSchedule : FXBACnetItemProperty
	{
		public ExceptionSchedule(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{
		}
	}

	[SerializableAttribute]
	public class SwPresentValue : PresentValue, IFXSwBACnetItemProperty
	{
		public SwPresentValue(BACnetProperty bacnetProp) : base(bacnetProp)
		{
		}

		/// <summary>
		/// Explicit implementation, so Commandable is read and written only through an
		/// IFXSwBACnetItemProperty reference; it starts false because the field is never
		/// initialised.
		/// </summary>
		bool IFXSwBACnetItemProperty.Commandable
		{
			get { return _commandable; }
			set { _commandable = value; }
		}

		bool _commandable;
	}

	[SerializableAttribute]
	public abstract class FXBACnetObjectProperty : FXBACnetProperty, IFXBACnetObjectProperty, IFXBACnetAssociableProperty
	{
		public FXBACnetObjectProperty(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{

		}

		internal eBACnetObjectTypes ObjType
		{
			get { return _objType; }
			set { _objType = value; }
		}

		#region Overrides

		/// <summary>
		/// Shows the linked object's name, not the identifier stored in Value; it shows an empty
		/// string while no object is assigned.
		/// </summary>
		internal override string PresentationValue()
		{
			string presValue = string.Empty;
			if (_obj != null)
				presValue = _obj.Name.ToString();
			return presValue;
		}
		#endregion Overrides

		#region IFXBACnetObjectProperty Members
		eBACnetObjectTypes IFXBACnetObjectProperty.RelatedObjType
		{
			get { return _objType; }
			set { _objType = value; }
		}

		IFXBACnetObject IFXBACnetObjectProperty.BACnetObject
		{
			get { return _obj; }
			// Assigning null only drops the reference: Value and ObjType keep the previous
			// object's identifier and type, while IsAssociated turns false.
			set
			{
				_obj = value;
				if (_obj != null)
				{
					// The identifier is stored as its decimal string, e.g. Identifier 12 gives
					// Value "12".
					Value.Value = _obj.Identifier.ToString();
					ObjType = _obj.Type;
				}
			}
		}
		#endregion IFXBACnetObjectProperty Members

		#region IFXBACnetAssociableProperty Members

		bool IFXBACnetAssociableProperty.IsExplicitLink
		{
			get { return _isExplicitLink; }
		}

		bool IFXBACnetAssociableProperty.IsMandatoryLink
		{
			get { return _isMandatoryLink; }
		}

		bool IFXBACnetAssociableProperty.IsAssociated
		{
			// Association depends only on whether an object is held; a Value of UNDEFINED_ID or a
			// leftover identifier makes no difference.
			get { return (!(_obj == null)); }
		}

		#endregion

		#region Fields

		/// <summary>
		/// Placeholder identifier that subclasses write into Value before any object is linked.
		/// </summary>
		protected const String UNDEFINED_ID = "-1";
		protected eBACnetObjectTypes _objType;
		protected bool _isExplicitLink;
		protected bool _isMandatoryLink;
		private IFXBACnetObject _obj;

		#endregion Fields

	}

	[SerializableAttribute]
	public class ObjectPropertyReference : FXBACnetObjectProperty
	{
		public ObjectPropertyReference(BACnetProperty bacnetProp) : base(bacnetProp)
		{
			_isExplicitLink = true;
			_isMandatoryLink = true;
			// Starts unlinked with the placeholder identifier and MSV type, as an explicit link
			// that must be made.
			Value.Value = UNDEFINED_ID;
			_objType = eBACnetObjectTypes.MSV;
		}
	}

	[SerializableAttribute]
	public class NotificationClassProp : FXBACnetObjectProperty
	{
		public NotificationClassProp(BACnetProperty bacnetProp) : base(bacnetProp)
		{
		}
	}

	[SerializableAttribute]
	public class HolidayCalendar : FXBACnetObjectProperty
	{
		public HolidayCalendar(BACnetProperty bacnetProp) : base(bacnetProp)
		{
		}
	}

	[SerializableAttribute]
	public class AlternateCalendar : FXBACnetObjectProperty
	{
		public AlternateCalendar(BACnetProperty bacnetProp)
			: base(bacnetProp)
		{
		}
	}

	[SerializableAttribute]
	public class ListOfObjectPropertyReferences : FXBACnetObjectProperty
	{
		public ListOfObjectPropertyReferences(BACnetProperty bacnetProp) : base(bacnetProp)
		{
			// Same placeholder and MSV type as ObjectPropertyReference, but both link flags keep
			// their default false, so this link is neither explicit nor mandatory.
			Value.Value = UNDEFINED_ID;
			_objType = eBACnetObjectTypes.MSV;
		}
	}

	#endregion properety classes
} // namespace
