/*
 * Wraps a BACnet binary input for design-time editing and linking. Init copies each public
 * property of a template object onto this instance. It wraps every property that is visible in
 * design or marked for compilation, parents each wrapper to this object, and passes the list to an
 * IFXBACnetObjImp that then answers all IFXBACnetObject members. UpdateProperties follows the item
 * linked to PresentValue to its object info, relinks OutOfService and Polarity to the supplier
 * items named by its reference keys, and normalizes their string values.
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
	public class FXBinaryInput : BinaryInput, IFXBACnetObject
	{
        /// <summary>
        /// Every explicit IFXBACnetObject member below forwards to this. It is assigned only at the
        /// end of a successful Init, so on a newly constructed object those members dereference
        /// null until then.
        /// </summary>
        private IFXBACnetObject _objImp;

		#region Private Members

		/// <summary>
		/// Each property that falls to the default case in Init overwrites this field, so it keeps
		/// only the last one, while all of them still go into the design list.
		/// </summary>
		internal FXBACnetProperty _fxBacProp;
		internal FXBACnetProperty _presentValue;
		internal FXBACnetProperty _polarity;
		internal FXBACnetProperty _outOfService;

		#endregion

		#region Construction/Destruction/Helper Methods

		public FXBinaryInput()
		{
		}

		/// <summary>
		/// Returns false instead of throwing when any step fails. _objImp is then not replaced, but
		/// properties copied before the failure stay on this object.
		/// </summary>
		public Boolean Init(BACnetObject template)
		{
            Boolean result = true;

			List<FXBACnetProperty> designProperties = new List<FXBACnetProperty>();

			try
			{
				// The properties come from the template's runtime type. This object must be an
				// instance of the type declaring each one, and each value must be a
				// BACnetProperty; otherwise SetValue or the cast below throws and Init returns
				// false.
				PropertyInfo[] infos = template.GetType().GetProperties();
				foreach (PropertyInfo info in infos)
				{
					// Copy property value from template.
					info.SetValue(this, info.GetValue(template, null), null);

					// Wrap it with FXBACnetProperty.
					BACnetProperty bacProp = (BACnetProperty)info.GetValue(template, null);
					// A property that is neither visible nor to be compiled is still copied above,
					// but it gets no wrapper and never reaches the design list.
					if (bacProp.DesignQualifiers.IsVisible || bacProp.CompileQualifiers.ToBeCompiled)
					{
						PropertyInfo fxBacPropInfo = null;

						switch ((eBACnetPropertyIdentifier)bacProp.BACnetPropertyIdentifier)
						{
						case eBACnetPropertyIdentifier.PresentValue:
							{
								_presentValue = new PresentValue(bacProp);
								// Naming the return type picks this class's FXBACnetProperty-typed
								// property. In every case the property looked up returns the field
								// set just before, so po below is always the new wrapper.
								fxBacPropInfo = this.GetType().GetProperty("PresentValue", typeof(FXBACnetProperty));
							}
							break;
						case eBACnetPropertyIdentifier.Polarity:
							{
								_polarity = new Polarity(bacProp);
								fxBacPropInfo = this.GetType().GetProperty("Polarity", typeof(FXBACnetProperty));
							}
							break;
						case eBACnetPropertyIdentifier.OutOfService:
							{
								_outOfService = new OutOfService(bacProp);
								fxBacPropInfo = this.GetType().GetProperty("OutOfService", typeof(FXBACnetProperty));
							}
							break;
						default:
							{
								_fxBacProp = new FXBACnetProperty(bacProp);
								fxBacPropInfo = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
							}
							break;
						}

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
		public FXBACnetProperty Polarity
		{
			get { return _polarity; }
			set { _polarity = value; }
		}
		[XmlIgnore]
		public FXBACnetProperty OutOfService
		{
			get { return _outOfService; }
			set { _outOfService = value; }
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

        /// <summary>
        /// Does nothing unless the item on the PresentValue wrapper implements IFXBACnetItemExt.
        /// That wrapper must implement IFXBACnetItemProperty and the item's ObjectInfo must be an
        /// IFXBIObjectInfo, or a cast throws.
        /// </summary>
        void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
        {
            //Update the Polarity propery's value acording to the reference output
            FXBACnetProperty property = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
            IFXBACnetItemProperty itemProperty = (IFXBACnetItemProperty)property;
            IFXBACnetItemExt networkItem = itemProperty.Item as IFXBACnetItemExt;
            if (networkItem != null)
            {
                IFXBIObjectInfo objectInfo = (IFXBIObjectInfo)networkItem.ObjectInfo;

                // The link is cleared first, so a key missing from the supplier leaves
                // OutOfService unlinked rather than pointing at an earlier item.
                FXBACnetProperty property2 = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.OutOfService);
                ((IFXBACnetItemProperty)property2).Item = null;
                if (bacItmSup.FXBACnetItems.ContainsKey(objectInfo.RefInputKey))
                {
                    ((IFXBACnetItemProperty)property2).Item = bacItmSup.FXBACnetItems[objectInfo.RefInputKey];
                }

                // With an empty input key the value always ends as "-1". With a key, "-1" becomes
                // "1", and any other number becomes "1" if non-zero or "0" if zero; for example
                // "1" gives -1, true, "1". A non-numeric value such as an empty string makes
                // Convert.ToInt32 throw, and nothing here catches it.
                if (property2.Value.Value == "-1")
                {
                    // The property value was not changed in the design time
                    // Item /last value/ State coresponds to NONE(id=-1) value ; State /last value-1/coresponds to the first available enum value (as default);
                    property2.Value.Value = objectInfo.RefInputKey != String.Empty ? "1" : "-1";
                }
                else if (objectInfo.RefInputKey != String.Empty)
                {
                    // The property value was changed in the design time
                    property2.Value.Value = Convert.ToBoolean(-Convert.ToInt32(property2.Value.Value)) ? "1" : "0";
                }
                else
                {
                    property2.Value.Value = "-1";
                }

                //Two part function that properly updates the polarity and updates the UI
                FXBACnetProperty property3 = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.Polarity);
                ((IFXBACnetItemProperty)property3).Item = null;
                if (bacItmSup.FXBACnetItems.ContainsKey(objectInfo.RefPolarityKey))
                {
                    ((IFXBACnetItemProperty)property3).Item = bacItmSup.FXBACnetItems[objectInfo.RefPolarityKey];
                }

                // 0: Normal
                // 1: Reverse
                if ((property3.Value.Value == "-1") || (property3.Value.Value == String.Empty))
                {
                    //The property value was not changed in the Design time
                    property3.Value.Value = "1";
                }
                
                // Update the Polarity Value to actually be the just the value that was just put in
                property3.Value.Value = Convert.ToBoolean(-Convert.ToInt32(property3.Value.Value)) && objectInfo.RefPolarityKey != String.Empty ? "1" : "0";
            }
        }
        #endregion
	}
}
