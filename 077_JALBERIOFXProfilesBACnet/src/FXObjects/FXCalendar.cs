/*
 * Wraps a BACnet calendar for design-time editing. Init copies the template's public properties
 * onto this object and wraps each visible or compiled one, with DateList and PresentValue in
 * dedicated subclasses and the rest generically. It parents the wrappers and hands them to an
 * IFXBACnetObjImp that serves all IFXBACnetObject members. UpdateProperties follows the item
 * linked to PresentValue to its scheduler object info and relinks DateList to the supplier item
 * named by its input key.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml.Serialization;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
    [Serializable]
	public class FXCalendar : Calendar, IFXBACnetObject
	{
        internal const String CALENDAR_HOLIDAY_SUFFIX = "_Hday";
        internal const String CALENDAR_ALTERNATE_SUFFIX = "_Alt";

        /// <summary>
        /// This backs every explicit IFXBACnetObject member. It is set only after a successful
        /// Init, so those members dereference null on a new instance before that.
        /// </summary>
        private IFXBACnetObject _objImp;

		#region Private Members

		/// <summary>
		/// Each default-case property overwrites this field, so it holds only the last one; the
		/// design list keeps every one.
		/// </summary>
		internal FXBACnetProperty _fxBacProp;
		internal FXBACnetProperty _presentValue;
		internal FXBACnetProperty _dateList;

		#endregion

		#region Construction/Destruction/Helper Methods

		public FXCalendar()
		{
		}

		/// <summary>
		/// Swallows any exception and returns false. Properties copied before the failure remain,
		/// and the previous _objImp is kept.
		/// </summary>
		public Boolean Init(BACnetObject template)
		{
            Boolean result = true;

			List<FXBACnetProperty> designProperties = new List<FXBACnetProperty>();

			try
			{
				// The template's runtime type drives the loop. Each of its properties must be
				// writable on this object and hold a BACnetProperty, otherwise SetValue or the
				// cast throws and Init returns false.
				PropertyInfo[] infos = template.GetType().GetProperties();
				foreach (PropertyInfo info in infos)
				{
					// Copy property value from template.
					info.SetValue(this, info.GetValue(template, null), null);

					// Wrap it with FXBACnetProperty.
					BACnetProperty bacProp = (BACnetProperty)info.GetValue(template, null);
					if (bacProp.DesignQualifiers.IsVisible || bacProp.CompileQualifiers.ToBeCompiled)
					{
						PropertyInfo fxBacPropInfo = null;

						// DateList and PresentValue get their own subclasses and fields; all other
						// wrapped properties share the generic type.
						switch ((eBACnetPropertyIdentifier)bacProp.BACnetPropertyIdentifier)
						{
						case eBACnetPropertyIdentifier.DateList:
							{
								_dateList = new DateList(bacProp);
								fxBacPropInfo = this.GetType().GetProperty("DateList", typeof(FXBACnetProperty));
							}
							break;
						case eBACnetPropertyIdentifier.PresentValue:
							{
								_presentValue = new PresentValue(bacProp);
								fxBacPropInfo = this.GetType().GetProperty("PresentValue", typeof(FXBACnetProperty));
							}
							break;
						default:
							{
								_fxBacProp = new FXBACnetProperty(bacProp);
								fxBacPropInfo = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
							}
							break;
						}

						// The property looked up in each case returns the field just set, so po is
						// always this iteration's wrapper.
						FXBACnetProperty po = (FXBACnetProperty)fxBacPropInfo.GetValue(this, null);
						designProperties.Add(po);
                        po.SetParent(this);
					}
				}

                _objImp = new IFXBACnetObjImp(this, designProperties);
			}
            catch (Exception)
            {
                result = false;
            }

			return result;
		}
		#endregion

		#region Public Members

		[XmlIgnore]
		public FXBACnetProperty PresentValue
		{
			get { return _presentValue; }
			set { _presentValue = value; }
		}
		[XmlIgnore]
		public FXBACnetProperty DateList
		{
			get { return _dateList; }
			set { _dateList = value; }
		}
		[XmlIgnore]
		public FXBACnetProperty FxBacProp
		{
			get { return _fxBacProp; }
			set { _fxBacProp = value; }
		}

		#endregion

		#region IFXBACnetObject Members

        string IFXBACnetObject.Name
        {
            get { return _objImp.Name; }
        }

        eBACnetObjectTypes IFXBACnetObject.Type
        {
            get { return _objImp.Type; }
        }

        int IFXBACnetObject.Identifier
        {
            get { return _objImp.Identifier; }
        }

        bool IFXBACnetObject.CanBeRemoved
        {
            get { return _objImp.CanBeRemoved; }
        }

        bool IFXBACnetObject.CanBeRenamed
        {
            get { return _objImp.CanBeRenamed; }
        }

        bool IFXBACnetObject.IsFxMappable
        {
            get { return _objImp.IsFxMappable; }
        }

        bool IFXBACnetObject.IsMapped
        {
            get
            {
                return _objImp.IsMapped;
            }
        }

        void IFXBACnetObject.SetMappingFlag(bool flag)
        {
            _objImp.SetMappingFlag(flag);
        }

        List<FXBACnetProperty> IFXBACnetObject.DesignProperties
        {
            get { return _objImp.DesignProperties; }
        }

        FXBACnetProperty IFXBACnetObject.GetPropertyById(eBACnetPropertyIdentifier Id)
        {
            return _objImp.GetPropertyById(Id);
        }

        void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
        {
            FXBACnetProperty property = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
            IFXBACnetItemProperty itemProperty = (IFXBACnetItemProperty)property;
            // Only an item implementing IFXBACnetItemExt triggers the update, and its ObjectInfo
            // must be an IFXSchedulerObjectInfo or the cast throws.
            IFXBACnetItemExt networkItem = itemProperty.Item as IFXBACnetItemExt;
            if (networkItem != null)
            {
                IFXSchedulerObjectInfo objectInfo = (IFXSchedulerObjectInfo)networkItem.ObjectInfo;

                property = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.DateList);
                ((IFXBACnetItemProperty)property).Item = null;
                if (bacItmSup.FXBACnetItems.ContainsKey(objectInfo.RefInputKey))
                {
                    ((IFXBACnetItemProperty)property).Item = bacItmSup.FXBACnetItems[objectInfo.RefInputKey];
                }
            }
        }

        #endregion
    }
}
