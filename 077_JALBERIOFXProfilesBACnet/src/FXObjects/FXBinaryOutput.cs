/*
 * Wraps a BACnet binary output for design-time editing and linking. Init copies the template's
 * public properties onto this instance and wraps each visible or compiled one, giving
 * PresentValue, Polarity and OutOfService their own subclasses. It then parents the wrappers to
 * this object and hands them to an IFXBACnetObjImp that serves all IFXBACnetObject members.
 * UpdateProperties reads the object info of the item linked to PresentValue, relinks and
 * normalizes OutOfService and Polarity from its reference keys, and copies the item's default
 * value into RelinquishDefault.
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
	public class FXBinaryOutput : BinaryOutput, IFXBACnetObject
    {
        /// <summary>
        /// This is the target of all IFXBACnetObject members below. Only a successful Init sets it,
        /// so calling them on a freshly constructed object dereferences null.
        /// </summary>
        private IFXBACnetObject _objImp;

		#region Private Members

		/// <summary>
		/// Holds only the most recent generically wrapped property, because each default-case
		/// property in Init overwrites it; the design list keeps all of them.
		/// </summary>
		internal FXBACnetProperty _fxBacProp;
		internal FXBACnetProperty _presentValue;
		internal FXBACnetProperty _polarity;
		internal FXBACnetProperty _outOfService;

		#endregion

		#region Construction/Destruction/Helper Methods

		public FXBinaryOutput()
		{
		}

		/// <summary>
		/// Any exception in the loop or the constructor call is swallowed and reported as false.
		/// Properties already copied from the template remain set, and the previous _objImp is
		/// kept.
		/// </summary>
		public Boolean Init(BACnetObject template)
		{
            Boolean result = true;

			List<FXBACnetProperty> designProperties = new List<FXBACnetProperty>();

			try
			{
				// Reflection runs over the template's runtime type. Each property must be writable
				// on this object and hold a BACnetProperty, else SetValue or the cast throws and
				// Init fails.
				PropertyInfo[] infos = template.GetType().GetProperties();
				foreach (PropertyInfo info in infos)
				{
					// Copy property value from template.
                    info.SetValue(this, info.GetValue(template, null), null);

					// Wrap it with FXBACnetProperty.
					BACnetProperty bacProp = (BACnetProperty)info.GetValue(template, null);
					// Properties failing both tests are copied but not wrapped, so GetPropertyById
					// cannot return them.
					if (bacProp.DesignQualifiers.IsVisible || bacProp.CompileQualifiers.ToBeCompiled)
					{
						PropertyInfo fxBacPropInfo = null;

						switch ((eBACnetPropertyIdentifier)bacProp.BACnetPropertyIdentifier)
						{
						case eBACnetPropertyIdentifier.PresentValue:
							{
								_presentValue = new PresentValue(bacProp);
								// The returnType argument restricts the lookup to the
								// FXBACnetProperty-typed property of this class. Reading it back
								// yields the wrapper stored in the field on the line before.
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

						// In all four cases the looked-up property returns the field just
						// assigned, so po is always this iteration's wrapper.
						FXBACnetProperty po = (FXBACnetProperty)fxBacPropInfo.GetValue(this, null);
                        designProperties.Add(po);
                        po.SetParent(this);
					}
				}

                // Constructed only after the loop so it sees the complete design list.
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

		/// <summary>
		/// XmlIgnore excludes the wrappers from XML serialization; Init is what creates them.
		/// </summary>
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
        /// Returns without changes when the PresentValue item is null or not an IFXBACnetItemExt.
        /// Its ObjectInfo must be an IFXBOObjectInfo, or the cast throws.
        /// </summary>
        void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
        {
            //Update the Polarity propery's value acording to the reference output
            FXBACnetProperty property = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
            IFXBACnetItemProperty itemProperty = (IFXBACnetItemProperty)property;
            IFXBACnetItemExt networkItem = itemProperty.Item as IFXBACnetItemExt;
            if (networkItem != null)
            {
                IFXBOObjectInfo objectInfo = (IFXBOObjectInfo)networkItem.ObjectInfo;

                // OutOfService is unlinked before the lookup, so it ends linked only when the
                // supplier holds RefInputKey.
                FXBACnetProperty property2 = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.OutOfService);
                ((IFXBACnetItemProperty)property2).Item = null;
                if (bacItmSup.FXBACnetItems.ContainsKey(objectInfo.RefInputKey))
                {
                    ((IFXBACnetItemProperty)property2).Item = bacItmSup.FXBACnetItems[objectInfo.RefInputKey];
                }
                
                // No input key always yields "-1". With a key, "-1" becomes "1" and other numbers
                // map to "1" when non-zero or "0" when zero; for example "0" negates to 0, false,
                // "0". A non-numeric value makes Convert.ToInt32 throw uncaught.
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

                // Two part function that properly updates the polarity and updates the UI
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

                // Update the Binary Output default value state as proposed by item state with the same name 
                FXBACnetProperty property4 = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.RelinquishDefault);
                // The item linked to PresentValue must implement IFXBACnetNetworkItem, or this
                // cast throws. Its DefaultValue string is written unchanged into
                // RelinquishDefault.
                property4.Value.Value = ((IFXBACnetNetworkItem)itemProperty.Item).DefaultValue;
            }
        }
        #endregion
	}
}
