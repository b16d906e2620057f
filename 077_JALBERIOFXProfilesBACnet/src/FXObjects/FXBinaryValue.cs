/*
 * Wraps a BACnet binary value for design-time editing. Init copies the template's public
 * properties onto this object and wraps each visible or compiled one, giving PresentValue an
 * SwPresentValue and every other property a generic FXBACnetProperty. It then hands the list to an
 * IFXBACnetObjImp that serves all IFXBACnetObject members. UpdateProperties reads the enumeration
 * type of the item linked to PresentValue and derives InactiveValue, ActiveValue and
 * RelinquishDefault from its first two states and its default value.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml.Serialization;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
    [Serializable]
	public class FXBinaryValue : BinaryValue, IFXBACnetObject
	{
        /// <summary>
        /// This is the number of enumeration states UpdateProperties reads from the linked item's
        /// type. States must hold at least this many entries or indexing throws.
        /// </summary>
        public const Int32 MAX_NUM_OF_STATES = 2;

        /// <summary>
        /// Every IFXBACnetObject member forwards here. Init assigns it last, so on a new instance
        /// those members dereference null until Init has succeeded.
        /// </summary>
        private IFXBACnetObject _objImp;

		#region Private Members

		/// <summary>
		/// Only the last generically wrapped property stays in this field, but all of them are in
		/// the design list.
		/// </summary>
		internal FXBACnetProperty _fxBacProp;
		internal FXBACnetProperty _presentValue;

		#endregion

		#region Construction/Destruction/Helper Methods

		public FXBinaryValue()
		{
		}

		/// <summary>
		/// Returns false on any exception instead of throwing. Properties copied before the failure
		/// remain on this object, and _objImp is not replaced.
		/// </summary>
		public Boolean Init(BACnetObject template)
		{
            Boolean result = true;

			List<FXBACnetProperty> designProperties = new List<FXBACnetProperty>();

			try
			{
				// Each property of the template's runtime type must be settable on this object and
				// hold a BACnetProperty, or Init fails.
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

						// Only PresentValue gets a dedicated subclass here; every other visible or
						// compiled property is wrapped generically.
						switch ((eBACnetPropertyIdentifier)bacProp.BACnetPropertyIdentifier)
						{
						case eBACnetPropertyIdentifier.PresentValue:
							{
								_presentValue = new SwPresentValue(bacProp);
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

						// po is the wrapper created in this iteration, read back through the
						// property the switch selected.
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
            {
                // Nothing changes when PresentValue has no linked item. Otherwise its Type must be
                // an IEnumType and the item an IFXBACnetNetworkItem, or a cast throws.
                if (itemProperty.Item != null)
                {
                    IEnumType itemType = (IEnumType)((IFXBACnetNetworkItem)itemProperty.Item).Type;
                    Boolean isValueChanged = false;

                    //Update the Off/On values of the Binary Value
                    property = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.InactiveValue);
                    // The flag is set when InactiveValue already equals the string form of state 0
                    // or state 1; if it matches neither, it is replaced with state 1.
                    for (Int32 index = 0; index < MAX_NUM_OF_STATES; index++)
                    {
                        if (property.Value.Value == itemType.States[index].Value.ToString())
                        {
                            // The property value was not changed in the design time
                            isValueChanged = true;
                            break;
                        }
                    }

                    if (!isValueChanged)
                    {
                        // The property value was changed in the design time
                        property.Value.Value = itemType.States[1].Value.ToString();
                    }

                    // This is the inactive value after the check above; ActiveValue and
                    // RelinquishDefault are both derived from it.
                    String propertyValue = property.Value.Value;

                    property = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.ActiveValue);

                    // Each state that differs from the inactive value is written, so the last
                    // differing state wins. With states 0 and 1 and inactive "1", index 0 writes
                    // "0" and index 1 is skipped. If both states equal the inactive value,
                    // ActiveValue keeps its previous value.
                    for (Int32 index = 0; index < MAX_NUM_OF_STATES; index++)
                    {
                        Int32 enumValue = itemType.States[index].Value;
                        if (enumValue.ToString() != propertyValue)
                        {
                            property.Value.Value = itemType.States[index].Value.ToString();
                        }
                    }

                    property = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.RelinquishDefault);
                    // RelinquishDefault becomes "1" when the inactive value equals the item's
                    // DefaultValue string, and "0" otherwise.
                    if (propertyValue == ((IFXBACnetNetworkItem)itemProperty.Item).DefaultValue)
                    {
                        property.Value.Value = "1";
                    }
                    else
                    {
                        property.Value.Value = "0";
                    }
                }
            }
        }
        #endregion
	}
}
