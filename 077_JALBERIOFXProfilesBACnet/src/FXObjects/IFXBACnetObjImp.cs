/*
 * Shared implementation behind the FX BACnet object wrappers, which hand in themselves and their
 * list of design properties. Name, type and identifier are read from property values in that list
 * through GetPropertyById. Removal, renaming, mapping and linking decisions branch on the object
 * type, which is read back through the wrapper. For analog objects, SetUnitOfMeausure converts
 * limits, the COV increment and the Units property between measure systems using UoMManager, and
 * ResetUnitOfMeausure puts the COV increment back to zero. A property that is looked up but absent
 * from the list comes back null, so any member that dereferences it throws.
 */
using System;
using System.Text;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.BACnet.Items;
using JALBERIO.FX.Profiles.BACnet.Utility;
using System.Xml.Serialization;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
    [Serializable()]
    internal class IFXBACnetObjImp : IFXBACnetObject, IUoMDependentObject
    {
        /// <summary>
        /// The wrapper that owns this instance; type queries and property lookups go through it
        /// rather than through this object directly.
        /// </summary>
        private IFXBACnetObject _fxBacObj;
        /// <summary>
        /// The same list instance the wrapper built, held by reference and not copied; the order
        /// set in the constructor decides both DesignProperties order and which entry
        /// GetPropertyById finds first.
        /// </summary>
        private List<FXBACnetProperty> _designPropertyList;

        // Constructor
        internal IFXBACnetObjImp(IFXBACnetObject fxBacObj, List<FXBACnetProperty> designPropertyList)
        {
            _fxBacObj = fxBacObj;
            _designPropertyList = designPropertyList;
            // Sorting happens once here, so properties added to the list later are not re-sorted.
            SortUtility.SortByVisualizationOrder(_designPropertyList);
        }
        /// <summary>
        /// Tries the default unit of each measure system from SI up to UK by enum value and returns
        /// the first whose BACnet id text equals id, or null when none match. Units that are not a
        /// system default are never matched.
        /// </summary>
        private IBACnetUnit _retriveBACnetUnit(string id, INumericType type)
        {
            IBACnetUnit tmpBACUnit = null;
            // BACnet units are listed for the SI, US and UK systems.
            for(int i = (int)eMeasureSystem.SI; i <= (int)eMeasureSystem.UK; i++)
            {
                // Throws if a measure system yields no unit, because BACnetId is then read on
                // null.
                tmpBACUnit = _retriveBACnetUnit((eMeasureSystem) i, type);
                if (id == tmpBACUnit.BACnetId.ToString())
                    return tmpBACUnit;
            }
            return null;
        }
        /// <summary>
        /// Returns the unit flagged IsDefault among the BACnet-compatible units for this system and
        /// numeric type. With no default flagged, the last unit visited is returned; with an empty
        /// list, null is returned.
        /// </summary>
        private IBACnetUnit _retriveBACnetUnit(eMeasureSystem ms, INumericType type)
        {
            IBACnetUnit bacUnit = null;
            
            // determine default unit used by JALBERIO_SI and JALBERIO_IP systems
            ICompatibleUnits unitsFound = UoMManager.GetInstance().GetBACnetCompatibleUoMList(type);
            List<ISystemUoM> tmp = unitsFound[ms];
            foreach (ISystemUoM sysUoM in tmp)
            {
                bacUnit = ((IBACnetUnit)sysUoM.Unit);
                if(bacUnit.IsDefault)
                    break;
            }
            return bacUnit;
        }
        // Exposed Methods
        string IFXBACnetObject.Name
        {
            get
            {
                // Returns the ObjectName value text as stored, with no parsing.
                return (_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ObjectName)).Value.Value;
            }
        }
        eBACnetObjectTypes IFXBACnetObject.Type
        {
            get
            {
                // The stored value text is parsed as an integer and cast to the enum; text that is
                // not a number throws FormatException.
                return (eBACnetObjectTypes)Convert.ToInt32((_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ObjectType)).Value.Value);
            }
        }
        int IFXBACnetObject.Identifier
        {
            get
            {
                return Convert.ToInt32((_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ObjectIdentifier)).Value.Value);
            }
        }
        bool IFXBACnetObject.CanBeRenamed
        {
            get
            {
                bool ret = true;
                // Device and File can never be renamed, MSV can be renamed exactly when it can be
                // removed, and every other type can.
                switch (_fxBacObj.Type)
                {
                    case eBACnetObjectTypes.Device:
                    case eBACnetObjectTypes.File:
                        ret = false;
                        break;
                    case eBACnetObjectTypes.MSV:
                        ret = _fxBacObj.CanBeRemoved;
                        break;
                    default: 
                        ret = true;
                        break;
                }
                return ret;
            }
        }
        bool IFXBACnetObject.CanBeRemoved
        {
            get
            {
                bool ret = true;
                IFXBACnetItemProperty item = null;
                IFXBACnetItemProperty item1 = null;
                // Calendar, Device, File and NotificationClass are fixed; MSV and Schedule depend
                // on what their present value is bound to; all others are removable.
                switch (_fxBacObj.Type)
                {
                    case eBACnetObjectTypes.Calendar:
                    case eBACnetObjectTypes.Device:
                    case eBACnetObjectTypes.File:
                    case eBACnetObjectTypes.NotificationClass:
                        ret = false;
                        break;
                    case eBACnetObjectTypes.MSV:
                        // Check for null, because at creation event will be null
                        item = (IFXBACnetItemProperty)_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                        // An MSV whose present value is bound to an event cannot be removed; an
                        // unbound one, as right after creation, can.
                        if (item.Item != null && item.Item is IFXBACnetEvent)
                        {
                            ret = false;
                        }
                        break;
                    case eBACnetObjectTypes.Schedule:
                        // Check for null, because at creation event will be null
                        item = (IFXBACnetItemProperty)_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                        item1 = (IFXBACnetItemProperty)_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule);
                        if (item.Item != null)
                        {
                            IFXBACnetItemExt item2 = (IFXBACnetItemExt)item.Item;
                            // A schedule whose scheduler info points its alternate event key at
                            // the weekly schedule item's key is not removable.
                            if (((IFXSchedulerObjectInfo)item2.ObjectInfo).RefAlternateEventKey == item1.Item.Key)
                            {
                                ret = false;
                            }
                        }
                        break;
                    default:
                        ret = true;
                        break;
                }
                return ret;
            }
        }
        bool IFXBACnetObject.IsFxMappable
        {
            get
            {
                bool ret = true;

                // Only NotificationClass, File and Device are excluded; any other type, including
                // unlisted ones, counts as mappable.
                switch (_fxBacObj.Type)
                {
                    case eBACnetObjectTypes.NotificationClass:
                    case eBACnetObjectTypes.File:
                    case eBACnetObjectTypes.Device:
                        ret = false;
                        break;
                }
                return ret;
            }
        }
        bool IFXBACnetObject.IsMapped
        {
            get
            {
                bool ret = false;
                IFXBACnetItemProperty item = null;
                IFXBACnetObjectProperty objectProperty = null;

                // Point, calendar, schedule and MSV objects count as mapped once their present
                // value carries an item; any type not listed is reported unmapped.
                switch (_fxBacObj.Type)
                {
                    case eBACnetObjectTypes.AI:
                    case eBACnetObjectTypes.AO:
                    case eBACnetObjectTypes.AV:
                    case eBACnetObjectTypes.BI:
                    case eBACnetObjectTypes.BO:
                    case eBACnetObjectTypes.BV:
                    case eBACnetObjectTypes.Calendar:
                    case eBACnetObjectTypes.Schedule:
                    case eBACnetObjectTypes.MSV:
                        item = (IFXBACnetItemProperty)_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);                            
                        if (item.Item != null) { ret = true; }
                        break;

                    case eBACnetObjectTypes.EventEnrollment:
                        objectProperty = (IFXBACnetObjectProperty)_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference);
                        // An event enrollment counts as mapped once its object property reference
                        // points at a BACnet object.
                        if (objectProperty.BACnetObject != null) { ret = true; }
                        break;
                }
                return ret;
            }
        }
        void IFXBACnetObject.SetMappingFlag(bool flag)
        {
            IFXBACnetAssociableProperty props = null;
            IFXBACnetItem item = null;
            FXBACnetEvent evt = null;

            // Only types whose present value or object reference can be associated change a link
            // flag; Calendar, Command, Device, Averaging and all other types are left alone.
            switch (_fxBacObj.Type)
            {
                case eBACnetObjectTypes.AI:
                case eBACnetObjectTypes.AO:
                case eBACnetObjectTypes.AV:
                case eBACnetObjectTypes.BI:
                case eBACnetObjectTypes.BO:
                case eBACnetObjectTypes.BV:
                case eBACnetObjectTypes.Schedule:
                case eBACnetObjectTypes.MSV:
                    props = (IFXBACnetAssociableProperty)_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                    if (props.IsAssociated)
                    {
                        item = ((IFXBACnetItemProperty)props).Item;
                        // When the present value is bound to an event, the flag is set on the
                        // event's related item rather than on the event itself.
                        if (item is IFXBACnetEvent)
                            ((FXBACnetItem)((FXBACnetEvent)item).RelatedItem).IsLinked = flag;
                        else
                            ((FXBACnetItem)item).IsLinked = flag;
                    }
                    break;

                case eBACnetObjectTypes.EventEnrollment:
                    props = (IFXBACnetAssociableProperty)_fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference);
                    if (props.IsAssociated)
                    {
                        IFXBACnetObject bo = ((IFXBACnetObjectProperty)props).BACnetObject;
                        // For an event enrollment, the flag goes to the event held by the present
                        // value of the referenced object, so that object's present value must hold
                        // an FXBACnetEvent or the cast throws.
                        evt = (FXBACnetEvent)((IFXBACnetItemProperty)bo.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item;
                        evt.IsLinked = flag;
                    }
                    break;

                case eBACnetObjectTypes.Calendar:
                case eBACnetObjectTypes.Command:
                case eBACnetObjectTypes.Device:
                case eBACnetObjectTypes.Averaging:
                default:
                    break;
            }
        }
        List<FXBACnetProperty> IFXBACnetObject.DesignProperties
        {
            get { return this._designPropertyList; }
        }
        /// <summary>
        /// Linear search in list order that returns the first property whose identifier matches, or
        /// null; duplicate identifiers are therefore shadowed by the earlier entry.
        /// </summary>
        FXBACnetProperty IFXBACnetObject.GetPropertyById(eBACnetPropertyIdentifier Id)
        {
            foreach (FXBACnetProperty p in this._designPropertyList)
                if (p.BACnetPropertyIdentifier == (int)Id)
                    return p;
            return null;
        }
        void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        void IUoMDependentObject.SetUnitOfMeausure(eMeasureSystem measureSystem)
        {
            IFXBACnetItemProperty fxItmPrpPresVal = null;
            IFXBACnetUoMProperty uomProp = null;
            IFXBACnetNetworkItem fxNwItem = null;
            FXBACnetProperty fxBacPrp = null;
            INumericType unitType = null;
            IBACnetUnit currentUnit = null;
            IBACnetUnit baseUnit = null;
            IBACnetUnit newUnit = null;
            string unitQty = string.Empty;

            // Present value and Units are fetched up front; only objects whose present value is
            // bound to an item are converted.
            fxItmPrpPresVal = (IFXBACnetItemProperty) _fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
            uomProp = (IFXBACnetUoMProperty) _fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.Units);
            if (fxItmPrpPresVal.Item != null)
            {
                fxNwItem = (IFXBACnetNetworkItem) fxItmPrpPresVal.Item;
                switch (_fxBacObj.Type)
                {
                    case eBACnetObjectTypes.AI:
                        unitType = ((IFXAIObjectInfo)((IFXBACnetItemExt)fxItmPrpPresVal.Item).ObjectInfo).UnitType;
                        // Stored values are taken to be in the SI default unit, and newUnit is the
                        // default unit of the requested system for the same numeric type.
                        currentUnit = _retriveBACnetUnit(eMeasureSystem.SI, unitType);
                        newUnit = _retriveBACnetUnit(measureSystem, unitType);

                        //IfAbnormalReliability
                        fxBacPrp = _fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.MinPresValue);
                        unitQty = ((IFXAIObjectInfo)((IFXBACnetItemExt)fxNwItem).ObjectInfo).ReliabilityLowLimit;
                        // Results are rounded to two places before being turned into text; for
                        // example, a converted 68.004 becomes 68 and is stored as the text "68".
                        fxBacPrp.Value.Value = Math.Round(UoMManager.GetInstance().Convert(Convert.ToDouble(unitQty), currentUnit, newUnit), 2).ToString();
                        
                        //IfAbveNormalReliability
                        unitQty = ((IFXAIObjectInfo)((IFXBACnetItemExt)fxNwItem).ObjectInfo).ReliabilityHighLimit;
                        fxBacPrp = _fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.MaxPresValue);
                        fxBacPrp.Value.Value = Math.Round(UoMManager.GetInstance().Convert(Convert.ToDouble(unitQty), currentUnit, newUnit), 2).ToString();

                        break;

                    case eBACnetObjectTypes.AO:
                        unitType = ((IFXAOObjectInfo)((IFXBACnetItemExt)fxItmPrpPresVal.Item).ObjectInfo).UnitType;
                        currentUnit = _retriveBACnetUnit(eMeasureSystem.SI, unitType);
                        newUnit = _retriveBACnetUnit(measureSystem, unitType);                    
                        break;

                    case eBACnetObjectTypes.AV:
                        unitType = (INumericType)fxNwItem.Type;
                        currentUnit = _retriveBACnetUnit(eMeasureSystem.SI, unitType);
                        newUnit = _retriveBACnetUnit(measureSystem, unitType);

                        // RelinquishDefault
                        fxBacPrp = _fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.RelinquishDefault);
                        // For AV, the relinquish default is rebuilt from the network item's
                        // default value rather than from the property's current text, so repeated
                        // calls do not compound conversions.
                        unitQty = (fxNwItem).DefaultValue;
                        fxBacPrp.Value.Value = Math.Round(UoMManager.GetInstance().Convert(Convert.ToDouble(unitQty), currentUnit, newUnit), 2).ToString();
                        break;
                }
                fxBacPrp = _fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.COV_Increment);
                // The COV increment bounds come from the unit type's Max and Min, converted from
                // SI into the new unit, so they follow the chosen system too.
                fxBacPrp.Value._setMax(Math.Round(UoMManager.GetInstance().Convert(unitType.Max.ToNumeric(), currentUnit, newUnit), 2).ToString());
                fxBacPrp.Value._setMin(Math.Round(UoMManager.GetInstance().Convert(unitType.Min.ToNumeric(), currentUnit, newUnit), 2).ToString());

                // retrieve the current UoM and then the new UoM, this is also UoM agnostic
                baseUnit = _retriveBACnetUnit(((FXBACnetProperty)uomProp).Value.Value, unitType);
                // Units is switched to the new unit object and its value text is set to that
                // unit's BACnet id.
                uomProp.BACnetUnit = newUnit;
                ((FXBACnetProperty)uomProp).Value.Value = uomProp.BACnetUnit.BACnetId.ToString();
                if (baseUnit == null)
                    baseUnit = currentUnit;

                // The COV increment value is converted from the unit it was last expressed in
                // (baseUnit) to the new unit, again rounded to two places.
                if (newUnit.UnitQuantity.ID == uomProp.BACnetUnit.UnitQuantity.ID)
                    fxBacPrp.Value.Value = Math.Round(UoMManager.GetInstance().Convert(Convert.ToDouble(fxBacPrp.Value.Value), baseUnit, newUnit), 2).ToString();
            }
        }
        void IUoMDependentObject.ResetUnitOfMeausure()
        {
            FXBACnetProperty fxBacPrp = null;
            // Resetting touches only the COV increment; limits, relinquish default and Units keep
            // whatever SetUnitOfMeausure last wrote.
            fxBacPrp = _fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.COV_Increment);
            // The property must also be an IFXBACnetDeviceProperty, otherwise the cast below
            // throws InvalidCastException after the value has already been set to "0".
            fxBacPrp.Value.Value = "0";
            ((IFXBACnetDeviceProperty)fxBacPrp).ApplicationOverride = false; 
        }
    }     
}
