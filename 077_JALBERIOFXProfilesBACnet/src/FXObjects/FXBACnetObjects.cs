/*
 * Builds the FX analog input, output and value objects from a BACnet template and keeps some of
 * their properties in step with the FX items they are bound to. Init copies every public property
 * of the template onto the new object, wraps each visible or compiled property in an FX class
 * chosen by its identifier, parents it to the object and hands the list to an IFXBACnetObjImp. All
 * IFXBACnetObject and IUoMDependentObject members then delegate to that object, so Init must run
 * first. UpdateProperties reads the item bound to the present value and, from its object info,
 * relinks out-of-service and reliability, writes limits and the relinquish default, and bounds the
 * COV increment.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Reflection;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using System.Diagnostics;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
	#region FX Analog Input Class

		[SerializableAttribute]
		public class FXAnalogInput : AnalogInput, IFXBACnetObject, IUoMDependentObject
		{
			public FXAnalogInput()
			{
			}

			/// <summary>
			/// Returns false instead of throwing when any step fails; _objImp is assigned last, so
			/// after a failure on a new object it stays null and the delegating members throw
			/// NullReferenceException.
			/// </summary>
			public bool Init(BACnetObject template)
			{
				bool res = true;
				List<FXBACnetProperty> lstProps = new List<FXBACnetProperty>();
				try
				{
					foreach (PropertyInfo propInfo in template.GetType().GetProperties())
					{
						// Reflection SetValue throws, and Init then returns false, unless this
						// object is an instance of the type declaring each template property and
						// that property is writable.
						propInfo.SetValue(this, propInfo.GetValue(template, null), null);
						// Every public property of the template is treated as a BACnetProperty:
						// one of another type fails the cast, and a null value fails at the
						// qualifier check, both ending Init with false.
						BACnetProperty p = (BACnetProperty)propInfo.GetValue(template, null);
						// Only properties shown at design time or marked for compilation get an FX
						// wrapper and enter the design list; the others are only copied.
						if (p.DesignQualifiers.IsVisible || p.CompileQualifiers.ToBeCompiled)
						{
							PropertyInfo tmp = null;
							// The identifier selects the wrapper class; identifiers without a case
							// get a plain FXBACnetProperty.
							switch (p.BACnetPropertyIdentifier)
							{

								case (int)eBACnetPropertyIdentifier.PresentValue:
									_presentValue = new PresentValue(p);
									// GetType is not virtual, so base.GetType() gives the runtime
									// type, and the lookup matches the public property by name and
									// FXBACnetProperty return type; for example, "PresentValue"
									// reads back the wrapper just stored in _presentValue.
									tmp = base.GetType().GetProperty("PresentValue", typeof(FXBACnetProperty));
									break;

								case (int)eBACnetPropertyIdentifier.Reliability:
									_reliability = new Reliability(p);
									tmp = base.GetType().GetProperty("Reliability", typeof(FXBACnetProperty));
									break;

								case (int)eBACnetPropertyIdentifier.OutOfService:
									_outOfService = new OutOfService(p);
									tmp = base.GetType().GetProperty("OutOfService", typeof(FXBACnetProperty));
									break;

								case (int)eBACnetPropertyIdentifier.Units:
									_units = new Units(p);
									tmp = base.GetType().GetProperty("Units", typeof(FXBACnetProperty));
									break;

								case (int)eBACnetPropertyIdentifier.COV_Increment:
									_covIncrement = new COVIncrement(p);
									tmp = base.GetType().GetProperty("COVIncrement", typeof(FXBACnetProperty));
									break;
								default:
									// Each unmatched property overwrites _fxBacProp, so the field
									// keeps only the last one. Every instance still reaches
									// lstProps, because the property is read back right after the
									// assignment.
									_fxBacProp = new FXBACnetProperty(p);
									tmp = base.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
									break;
							}

							FXBACnetProperty bacProp = (FXBACnetProperty)tmp.GetValue(this, null);
							lstProps.Add(bacProp);

							bacProp.SetParent(this);
						}
					}
					// Created only after all wrappers exist, since every IFXBACnetObject member,
					// GetPropertyById included, reads from it.
					_objImp = new IFXBACnetObjImp(this, lstProps);
				}
				catch (Exception e)
				{
					// The assertion shows only in debug builds; release builds just return false.
					Debug.Assert(false, e.Message);
					res = false;
				}
				return res;
			}

			#region Fields
			/// <summary>
			/// Holds only the last property without a dedicated field; see the default branch of
			/// Init.
			/// </summary>
			internal FXBACnetProperty _fxBacProp;
			internal FXBACnetProperty _presentValue;
			internal FXBACnetProperty _reliability;
			internal FXBACnetProperty _outOfService;
			internal FXBACnetProperty _units;
			internal FXBACnetProperty _covIncrement;
			IFXBACnetObject _objImp;
			#endregion Fields

			#region Properties

			/// <summary>
			/// XmlIgnore keeps the wrapper properties out of XML serialization; Init is what
			/// creates them.
			/// </summary>
			[XmlIgnore]
			public FXBACnetProperty PresentValue
			{
				get { return _presentValue; }
				set { _presentValue = value; }
			}

			[XmlIgnore]
			public FXBACnetProperty Reliability
			{
				get { return _reliability; }
				set { _reliability = value; }
			}

			[XmlIgnore]
			public FXBACnetProperty OutOfService
			{
				get { return _outOfService; }
				set { _outOfService = value; }
			}

			[XmlIgnore]
			public FXBACnetProperty Units
			{
				get { return _units; }
				set { _units = value; }
			}

			[XmlIgnore]
			public FXBACnetProperty COVIncrement
			{
				get { return _covIncrement; }
				set { _covIncrement = value; }
			}

			[XmlIgnore]
			public FXBACnetProperty FxBacProp
			{
				get { return _fxBacProp; }
				set { _fxBacProp = value; }
			}
			#endregion Properties
		

		#region IFXBACnetObject Members
		#region Properties

		/// <summary>
		/// Every IFXBACnetObject member forwards to _objImp, built in Init from this object and its
		/// wrapped properties.
		/// </summary>
		String IFXBACnetObject.Name
		{
			get { return _objImp.Name; }
		}

		eBACnetObjectTypes IFXBACnetObject.Type
		{
			get { return _objImp.Type; }
		}

		Int32 IFXBACnetObject.Identifier
		{
			get { return _objImp.Identifier; }
		}

		Boolean IFXBACnetObject.CanBeRemoved
		{
			get { return _objImp.CanBeRemoved; }
		}

		Boolean IFXBACnetObject.CanBeRenamed
		{
			get { return _objImp.CanBeRenamed; }
		}

		Boolean IFXBACnetObject.IsFxMappable
		{
			get { return _objImp.IsFxMappable; }
		}

		Boolean IFXBACnetObject.IsMapped
		{
			get { return _objImp.IsMapped; }
		}

		void IFXBACnetObject.SetMappingFlag(Boolean flag)
		{
			_objImp.SetMappingFlag(flag);
		}


		List<FXBACnetProperty> IFXBACnetObject.DesignProperties
		{
			get { return _objImp.DesignProperties; }
		}

		#endregion Properties

		#region Methods

		FXBACnetProperty IFXBACnetObject.GetPropertyById(eBACnetPropertyIdentifier Id)
		{
			return _objImp.GetPropertyById(Id);
		}

		/// <summary>
		/// The present value must cast to IFXBACnetItemProperty. The rest runs only when its item
		/// implements IFXBACnetItemExt, whose ObjectInfo must then be an IFXAIObjectInfo.
		/// </summary>
		void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
		{
			/// Update dependent on COV increment property settings
			FXBACnetProperty presVal = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
			IFXBACnetItemProperty itempProp = (IFXBACnetItemProperty)presVal;
			IFXBACnetItemExt fxItemExt = itempProp.Item as IFXBACnetItemExt;

			if (fxItemExt != null)
			{
				IFXAIObjectInfo fxAIObjInfo = (IFXAIObjectInfo)fxItemExt.ObjectInfo;

				// The out-of-service item link is cleared first and set again only when the
				// supplier holds an item under RefInputKey, so a link never outlives a key that no
				// longer resolves.
				FXBACnetProperty outOfServ = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.OutOfService);
				((IFXBACnetItemProperty)outOfServ).Item = null;

				if (bacItmSup.FXBACnetItems.ContainsKey(fxAIObjInfo.RefInputKey))
				{
					((IFXBACnetItemProperty)outOfServ).Item = bacItmSup.FXBACnetItems[fxAIObjInfo.RefInputKey];
				}

				// "-1" is kept while RefInputKey is empty and becomes "1" once a key is set. With
				// a non-empty key, a numeric value keeps its state: "0" gives 0, false, "0"; "1"
				// gives -1, true, "1"; any other non-zero number gives "1". An empty key resets
				// the value to "-1". A non-integer string makes Convert.ToInt32 throw
				// FormatException, which is not caught here.
				if (outOfServ.Value.Value == "-1")
				{
					outOfServ.Value.Value = fxAIObjInfo.RefInputKey != String.Empty ? "1" : "-1";
				}
				else
				{
					if (fxAIObjInfo.RefInputKey != String.Empty)
					{
						outOfServ.Value.Value = Convert.ToBoolean(-(Convert.ToInt32(outOfServ.Value.Value))) ? "1" : "0";
					}
					else
					{
						outOfServ.Value.Value = "-1";
					}
				}


				// Same clear-then-relink pattern, keyed by RefUnreliableKey; the value only
				// records whether such a key is set, "1" or "0".
				FXBACnetProperty reliab = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.Reliability);
				((IFXBACnetItemProperty)reliab).Item = null;

				if (bacItmSup.FXBACnetItems.ContainsKey(fxAIObjInfo.RefUnreliableKey))
				{
					((IFXBACnetItemProperty)reliab).Item = bacItmSup.FXBACnetItems[fxAIObjInfo.RefUnreliableKey];
				}

				reliab.Value.Value = fxAIObjInfo.RefUnreliableKey != String.Empty ? "1" : "0";

				// The object info's reliability limits go into the max and min present value
				// properties.
				FXBACnetProperty relHighLimit = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.MaxPresValue);
				relHighLimit.Value.Value = fxAIObjInfo.ReliabilityHighLimit;

				FXBACnetProperty relLowLimit = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.MinPresValue);
				relLowLimit.Value.Value = fxAIObjInfo.ReliabilityLowLimit;

				// The COV increment bounds follow the bound item's numeric range, written as
				// strings. This needs _covIncrement, which Init creates only when COV_Increment is
				// visible or compiled, and an item type that implements INumericType.
				_covIncrement.Value._setMax(((INumericType)fxItemExt.Type).Max.ToNumeric().ToString());
				_covIncrement.Value._setMin(((INumericType)fxItemExt.Type).Min.ToNumeric().ToString());
			}
		}

		#endregion Methods

		#region IUoMDependentObject Members

		/// <summary>
		/// Unit changes are passed to _objImp, which must implement IUoMDependentObject or the cast
		/// throws InvalidCastException.
		/// </summary>
		void IUoMDependentObject.SetUnitOfMeausure(eMeasureSystem measureSystem)
		{
			((IUoMDependentObject)_objImp).SetUnitOfMeausure(measureSystem);
		}

		void IUoMDependentObject.ResetUnitOfMeausure()
		{
			((IUoMDependentObject)_objImp).ResetUnitOfMeausure();
		}
		#endregion

		#endregion IFXBACnetObject Members
	}

	#endregion FX Analog Input Class

	#region FX Analog Output Class
	/// <summary>
	/// Built and delegated like FXAnalogInput. Its UpdateProperties keys out-of-service on
	/// RefDisableKey and sets the relinquish default instead of reliability values.
	/// </summary>
	[SerializableAttribute]
	public class FXAnalogOutput : AnalogOutput, IFXBACnetObject, IUoMDependentObject
	{
		public FXAnalogOutput()
		{
		}

		/// <summary>
		/// Same steps as FXAnalogInput.Init, but Reliability has no case here and lands in the
		/// default branch as a plain FXBACnetProperty.
		/// </summary>
		public bool Init(BACnetObject template)
		{
			bool res = true;
			List<FXBACnetProperty> lstProps = new List<FXBACnetProperty>();
			try
			{
				foreach (PropertyInfo propInfo in template.GetType().GetProperties())
				{
					propInfo.SetValue(this, propInfo.GetValue(template, null), null);
					BACnetProperty p = (BACnetProperty)propInfo.GetValue(template, null);
					if (p.DesignQualifiers.IsVisible || p.CompileQualifiers.ToBeCompiled)
					{
						PropertyInfo tmp = null;
						switch (p.BACnetPropertyIdentifier)
						{

							case (int)eBACnetPropertyIdentifier.PresentValue:
								_presentValue = new PresentValue(p);
								tmp = base.GetType().GetProperty("PresentValue", typeof(FXBACnetProperty));
								break;

							case (int)eBACnetPropertyIdentifier.OutOfService:
								_outOfService = new OutOfService(p);
								tmp = base.GetType().GetProperty("OutOfService", typeof(FXBACnetProperty));
								break;

							case (int)eBACnetPropertyIdentifier.Units:
								_units = new Units(p);
								tmp = base.GetType().GetProperty("Units", typeof(FXBACnetProperty));
								break;

							case (int)eBACnetPropertyIdentifier.COV_Increment:
								_covIncrement = new COVIncrement(p);
								tmp = base.GetType().GetProperty("COVIncrement", typeof(FXBACnetProperty));
								break;
							default:
								_fxBacProp = new FXBACnetProperty(p);
								tmp = base.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
								break;
						}

						FXBACnetProperty bacProp = (FXBACnetProperty)tmp.GetValue(this, null);
						lstProps.Add(bacProp);

						bacProp.SetParent(this);
					}
				}
				_objImp = new IFXBACnetObjImp(this, lstProps);
			}
			catch (Exception e)
			{
				Debug.Assert(false, e.Message);
				res = false;
			}
			return res;
		}

		#region Fields
		internal FXBACnetProperty _fxBacProp;
		internal FXBACnetProperty _presentValue;
		internal FXBACnetProperty _outOfService;
		internal FXBACnetProperty _units;
		internal FXBACnetProperty _covIncrement;
		IFXBACnetObject _objImp;
		#endregion Fields

		#region Properties

		[XmlIgnore]
		public FXBACnetProperty PresentValue
		{
			get { return _presentValue; }
			set { _presentValue = value; }
		}

		[XmlIgnore]
		public FXBACnetProperty OutOfService
		{
			get { return _outOfService; }
			set { _outOfService = value; }
		}

		[XmlIgnore]
		public FXBACnetProperty Units
		{
			get { return _units; }
			set { _units = value; }
		}

		[XmlIgnore]
		public FXBACnetProperty COVIncrement
		{
			get { return _covIncrement; }
			set { _covIncrement = value; }
		}

		[XmlIgnore]
		public FXBACnetProperty FxBacProp
		{
			get { return _fxBacProp; }
			set { _fxBacProp = value; }
		}

		#endregion Properties
		#region IFXBACnetObject Members
		#region Properties

		String IFXBACnetObject.Name
		{
			get { return _objImp.Name; }
		}

		eBACnetObjectTypes IFXBACnetObject.Type
		{
			get { return _objImp.Type; }
		}

		Int32 IFXBACnetObject.Identifier
		{
			get { return _objImp.Identifier; }
		}

		Boolean IFXBACnetObject.CanBeRemoved
		{
			get { return _objImp.CanBeRemoved; }
		}

		Boolean IFXBACnetObject.CanBeRenamed
		{
			get { return _objImp.CanBeRenamed; }
		}

		Boolean IFXBACnetObject.IsFxMappable
		{
			get { return _objImp.IsFxMappable; }
		}

		Boolean IFXBACnetObject.IsMapped
		{
			get { return _objImp.IsMapped; }
		}

		void IFXBACnetObject.SetMappingFlag(Boolean flag)
		{
			_objImp.SetMappingFlag(flag);
		}

		List<FXBACnetProperty> IFXBACnetObject.DesignProperties
		{
			get { return _objImp.DesignProperties; }
		}

		#endregion Properties

		#region Methods

		FXBACnetProperty IFXBACnetObject.GetPropertyById(eBACnetPropertyIdentifier Id)
		{
			return _objImp.GetPropertyById(Id);
		}

		/// <summary>
		/// The rest runs only when the present value's item implements IFXBACnetItemExt; its
		/// ObjectInfo must then be an IFXAOObjectInfo.
		/// </summary>
		void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
		{
			/// Update dependent on COV increment property settings
			FXBACnetProperty presVal = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
			IFXBACnetItemProperty itempProp = (IFXBACnetItemProperty)presVal;
			IFXBACnetItemExt fxItemExt = itempProp.Item as IFXBACnetItemExt;
			
			if (fxItemExt != null)
			{
				IFXAOObjectInfo fxAIObjInfo = (IFXAOObjectInfo)fxItemExt.ObjectInfo;

				FXBACnetProperty outOfServ = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.OutOfService);
				((IFXBACnetItemProperty)outOfServ).Item = null;

				// Same clear-then-relink and "-1"/"0"/"1" rules as FXAnalogInput, keyed by
				// RefDisableKey: "-1" with a non-empty key becomes "1", "0" and "1" keep their
				// state, and an empty key gives "-1".
				if (bacItmSup.FXBACnetItems.ContainsKey(fxAIObjInfo.RefDisableKey ))
				{
					((IFXBACnetItemProperty)outOfServ).Item = bacItmSup.FXBACnetItems[fxAIObjInfo.RefDisableKey];
				}

				if (outOfServ.Value.Value == "-1")
				{
					outOfServ.Value.Value = fxAIObjInfo.RefDisableKey != String.Empty ? "1" : "-1";
				}
				else
				{
					if (fxAIObjInfo.RefDisableKey != String.Empty)
					{
						outOfServ.Value.Value = Convert.ToBoolean(-(Convert.ToInt32(outOfServ.Value.Value))) ? "1" : "0";
					}
					else
					{
						outOfServ.Value.Value = "-1";
					}
				}

				// The relinquish default is copied from the bound item, which must also implement
				// IFXBACnetNetworkItem or the cast throws.
				FXBACnetProperty relDefault = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.RelinquishDefault);
				relDefault.Value.Value = ((IFXBACnetNetworkItem)itempProp.Item).DefaultValue;

				// As in FXAnalogInput, this needs _covIncrement from Init and a numeric item type.
				_covIncrement.Value._setMax(((INumericType)fxItemExt.Type).Max.ToNumeric().ToString());
				_covIncrement.Value._setMin(((INumericType)fxItemExt.Type).Min.ToNumeric().ToString());
			}
		}

		#endregion Methods

		#region IUoMDependentObject Members

		void IUoMDependentObject.SetUnitOfMeausure(eMeasureSystem measureSystem)
		{
			((IUoMDependentObject)_objImp).SetUnitOfMeausure(measureSystem);
		}

		void IUoMDependentObject.ResetUnitOfMeausure()
		{
			((IUoMDependentObject)_objImp).ResetUnitOfMeausure();
		}
		#endregion

		#endregion IFXBACnetObject Members
	}
	#endregion FX Analog Output Class

	#region FX Analog Value Class
	/// <summary>
	/// Analog value counterpart, with a switchable present value and no out-of-service or
	/// reliability wrappers.
	/// </summary>
	[SerializableAttribute]
	public class FXAnalogValue : AnalogValue, IFXBACnetObject, IUoMDependentObject
	{

		public FXAnalogValue()
		{
		}

		public bool Init(BACnetObject template)
		{
			bool res = true;
			List<FXBACnetProperty> lstProps = new List<FXBACnetProperty>();
			try
			{
				foreach (PropertyInfo propInfo in template.GetType().GetProperties())
				{
					propInfo.SetValue(this, propInfo.GetValue(template, null), null);
					BACnetProperty p = (BACnetProperty)propInfo.GetValue(template, null);
					if (p.DesignQualifiers.IsVisible || p.CompileQualifiers.ToBeCompiled)
					{
						PropertyInfo tmp = null;
						switch (p.BACnetPropertyIdentifier)
						{
							case (int)eBACnetPropertyIdentifier.PresentValue:
								// An SwPresentValue here, so the present value also carries the
								// Commandable flag of IFXSwBACnetItemProperty.
								_presentValue = new SwPresentValue(p);
								tmp = base.GetType().GetProperty("PresentValue", typeof(FXBACnetProperty));
								break;

							case (int)eBACnetPropertyIdentifier.Units:
								_units = new Units(p);
								tmp = base.GetType().GetProperty("Units", typeof(FXBACnetProperty));
								break;

							case (int)eBACnetPropertyIdentifier.COV_Increment:
								_covIncrement = new COVIncrement(p);
								tmp = base.GetType().GetProperty("COVIncrement", typeof(FXBACnetProperty));
								break;
							default:
								_fxBacProp = new FXBACnetProperty(p);
								tmp = base.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
								break;
						}

						FXBACnetProperty bacProp = (FXBACnetProperty)tmp.GetValue(this, null);
						lstProps.Add(bacProp);

						bacProp.SetParent(this);
					}
				}
				_objImp = new IFXBACnetObjImp(this, lstProps);
			}
			catch (Exception e)
			{
				Debug.Assert(false, e.Message);
				res = false;
			}
			return res;
		}

		#region Fields
		internal FXBACnetProperty _fxBacProp;
		internal FXBACnetProperty _presentValue;
		internal FXBACnetProperty _units;
		internal FXBACnetProperty _covIncrement;
		IFXBACnetObject _objImp;
		#endregion Fields

		#region Properties

		[XmlIgnore]
		public FXBACnetProperty PresentValue
		{
			get { return _presentValue; }
			set { _presentValue = value; }
		}

		[XmlIgnore]
		public FXBACnetProperty Units
		{
			get { return _units; }
			set { _units = value; }
		}

		[XmlIgnore]
		public FXBACnetProperty COVIncrement
		{
			get { return _covIncrement; }
			set { _covIncrement = value; }
		}

		[XmlIgnore]
		public FXBACnetProperty FxBacProp
		{
			get { return _fxBacProp; }
			set { _fxBacProp = value; }
		}

		#endregion Properties

		#region IFXBACnetObject Members
		#region Properties

		String IFXBACnetObject.Name
		{
			get { return _objImp.Name; }
		}

		eBACnetObjectTypes IFXBACnetObject.Type
		{
			get { return _objImp.Type; }
		}

		Int32 IFXBACnetObject.Identifier
		{
			get { return _objImp.Identifier; }
		}

		Boolean IFXBACnetObject.CanBeRemoved
		{
			get { return _objImp.CanBeRemoved; }
		}

		Boolean IFXBACnetObject.CanBeRenamed
		{
			get { return _objImp.CanBeRenamed; }
		}

		Boolean IFXBACnetObject.IsFxMappable
		{
			get { return _objImp.IsFxMappable; }
		}

		Boolean IFXBACnetObject.IsMapped
		{
			get { return _objImp.IsMapped; }
		}

		void IFXBACnetObject.SetMappingFlag(Boolean flag)
		{ _objImp.SetMappingFlag(flag); }


		List<FXBACnetProperty> IFXBACnetObject.DesignProperties
		{
			get { return _objImp.DesignProperties; }
		}

		#endregion Properties

		#region Methods

		FXBACnetProperty IFXBACnetObject.GetPropertyById(eBACnetPropertyIdentifier Id)
		{
			return _objImp.GetPropertyById(Id);
		}

		/// <summary>
		/// Only an IFXBACnetNetworkItem on the present value is needed; without one, nothing
		/// changes.
		/// </summary>
		void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
		{
			FXBACnetProperty presVal = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
			IFXBACnetItemProperty itempProp = (IFXBACnetItemProperty)presVal;
			IFXBACnetNetworkItem networkItem = itempProp.Item as IFXBACnetNetworkItem;

			if (networkItem != null)
			{
				IFXBACnetNetworkItem fxBacNetItem = networkItem;

				FXBACnetProperty relDefault = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.RelinquishDefault);
				// Reads the item again through the present value to take its default value.
				relDefault.Value.Value = ((IFXBACnetNetworkItem)itempProp.Item).DefaultValue;

				// Update dependent on COV increment property settings
				_covIncrement.Value._setMax(((INumericType)fxBacNetItem.Type).Max.ToNumeric().ToString());
				// Both bounds come from the network item's type, which must implement
				// INumericType; _covIncrement must have been created by Init.
				_covIncrement.Value._setMin(((INumericType)fxBacNetItem.Type).Min.ToNumeric().ToString());
			}

		}
		#endregion Methods

		#region IUoMDependentObject Members

		/// <summary>
		/// Forwarded to _objImp, as in the other analog classes.
		/// </summary>
		void IUoMDependentObject.SetUnitOfMeausure(eMeasureSystem measureSystem)
		{
			((IUoMDependentObject)_objImp).SetUnitOfMeausure(measureSystem);
		}

		void IUoMDependentObject.ResetUnitOfMeausure()
		{
			((IUoMDependentObject)_objImp).ResetUnitOfMeausure();
		}
		#endregion
		#endregion IFXBACnetObject Members

	}

	#endregion FX Analog Value Class
} //namespace
