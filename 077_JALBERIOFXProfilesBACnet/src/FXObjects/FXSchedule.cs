using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.FX.Profiles.BACnet.Items;
using System.Xml.Serialization;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
    
    /// <summary>
    /// Wraps a BACnet schedule template; schedule-specific properties get dedicated wrapper types
    /// and every other visible or compiled property gets a generic FXBACnetProperty.
    /// </summary>
    [Serializable()]
    public class FXSchedule : Schedule, IFXBACnetObject
    {
        internal const string NORMAL_SCHEDULE_NAME_SUFFIX = "_Nrml";
        internal const string ALTERNATE_SCHEDULE_NAME_SUFFIX = "_Alt";

        private IFXBACnetObject _objImp;

        internal FXBACnetProperty _fxBacProp;
        internal FXBACnetProperty _presentValue;
        internal FXBACnetProperty _onForcing;
        internal FXBACnetProperty _offForcing;
        internal FXBACnetProperty _weeklySchedule;
        internal FXBACnetProperty _exceptionSchedule;
        internal FXBACnetProperty _holidayCalendar;
        internal FXBACnetProperty _alternateCalendar;
        internal FXBACnetProperty _listOfObjectPropertyReferences;

        public FXSchedule() { }

        /// <summary>
        /// Same copy-and-wrap sequence as the notification class, with a typed wrapper for each
        /// schedule property; returns false on any failure.
        /// </summary>
        public bool Init(BACnetObject template)
        {
            bool ret = true;
            List<FXBACnetProperty> _designPropertyList = new List<FXBACnetProperty>();
            try
            {
                System.Reflection.PropertyInfo[] oList = template.GetType().GetProperties();
                foreach (System.Reflection.PropertyInfo o in oList)
                {
                    // Each template property is assigned to this object by reflection, so the
                    // template's public properties must all exist and be writable on FXSchedule.
                    o.SetValue(this, o.GetValue(template, null), null);
                    BACnetProperty p = (BACnetProperty)o.GetValue(template, null);
                    // Properties that are neither visible nor compiled are copied but get no
                    // wrapper and cannot be found through GetPropertyById.
                    if (p.DesignQualifiers.IsVisible || p.CompileQualifiers.ToBeCompiled)
                    {
                        System.Reflection.PropertyInfo f = null;
                        switch (p.BACnetPropertyIdentifier)
                        {
                            case (int)eBACnetPropertyIdentifier.PresentValue:
                                _presentValue = new PresentValue(p);
                                f = this.GetType().GetProperty("PresentValue", typeof(FXBACnetProperty));
                                break;
                            // The ACTIVE and INACTIVE present value identifiers come from the FX
                            // identifier enum and map to the on and off forcing wrappers.
                            case (int)eFXBACnetPropertyIdentifier.ACTIVE_PRESENT_VALUE:
                                _onForcing = new OnForcing(p);
                                f = this.GetType().GetProperty("OnForcing", typeof(FXBACnetProperty));
                                break;
                            case (int)eFXBACnetPropertyIdentifier.INACTIVE_PRESENT_VALUE:
                                _offForcing = new OffForcing(p);
                                f = this.GetType().GetProperty("OffForcing", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.WeeklySchedule:
                                _weeklySchedule = new WeeklySchedule(p);
                                f = this.GetType().GetProperty("WeeklySchedule", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.ExceptionSchedule:
                                _exceptionSchedule = new ExceptionSchedule(p);
                                f = this.GetType().GetProperty("ExceptionSchedule", typeof(FXBACnetProperty));
                                break;
                            case (int)eFXBACnetPropertyIdentifier.HOLIDAY_CALENDAR:
                                _holidayCalendar = new HolidayCalendar(p);
                                f = this.GetType().GetProperty("HolidayCalendar", typeof(FXBACnetProperty));
                                break;
                            case (int)eFXBACnetPropertyIdentifier.ALTERNATE_CALENDAR:
                                _alternateCalendar = new AlternateCalendar(p);
                                f = this.GetType().GetProperty("AlternateCalendar", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.ListOfObjectPropertyReferences:
                                _listOfObjectPropertyReferences = new ListOfObjectPropertyReferences(p);
                                f = this.GetType().GetProperty("ListOfObjectPropertyReferences", typeof(FXBACnetProperty));
                                break;
                            default:
                                // Generic properties share _fxBacProp, which keeps only the last
                                // one; the list entries stay distinct because each is added before
                                // the field is overwritten.
                                _fxBacProp = new FXBACnetProperty(p);
                                // Each lookup name must match a public property of type
                                // FXBACnetProperty below, or the GetValue call that follows fails
                                // and Init returns false.
                                f = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
                                break;
                        }
                        FXBACnetProperty fp = (FXBACnetProperty)f.GetValue(this, null);
                        _designPropertyList.Add(fp);
                        fp.SetParent(this);
                    }
                }

                // The list is sorted by visualization order in the wrapper, so the design order is
                // not the template's declaration order.
                _objImp = new IFXBACnetObjImp(this, _designPropertyList);
            }
            catch (Exception ex)
            {
                // On failure _objImp stays null and every interface member delegating to it
                // throws.
                ret = false;
            }
            return ret;
        }

        [XmlIgnore()]
        public FXBACnetProperty PresentValue
        {
            get { return _presentValue; }
            set { _presentValue = value; }
        }
        [XmlIgnore()]
        public FXBACnetProperty OnForcing
        {
            get { return _onForcing; }
            set { _onForcing = value; }
        }
        [XmlIgnore()]
        public FXBACnetProperty OffForcing
        {
            get { return _offForcing; }
            set { _offForcing = value; }
        }
        [XmlIgnore()]
        public FXBACnetProperty WeeklySchedule
        {
            get { return _weeklySchedule; }
            set { _weeklySchedule = value; }
        }
        [XmlIgnore()]
        public FXBACnetProperty ExceptionSchedule
        {
            get { return _exceptionSchedule; }
            set { _exceptionSchedule = value; }
        }
        [XmlIgnore()]
        public FXBACnetProperty HolidayCalendar
        {
            get { return _holidayCalendar; }
            set { _holidayCalendar = value; }
        }
        [XmlIgnore()]
        public FXBACnetProperty AlternateCalendar
        {
            get { return _alternateCalendar; }
            set { _alternateCalendar = value; }
        }
        [XmlIgnore()]
        public FXBACnetProperty ListOfObjectPropertyReferences
        {
            get { return _listOfObjectPropertyReferences; }
            set { _listOfObjectPropertyReferences = value; }
        }

        [XmlIgnore()]
        public FXBACnetProperty FxBacProp
        {
            get { return _fxBacProp; }
            set { _fxBacProp = value; }
        }
        /// <summary>
        /// BACnet Object Name of the device, Exposed Method
        /// </summary>
        string IFXBACnetObject.Name
        {
            get { return _objImp.Name; }
        }
        /// <summary>
        /// BACnet Object Type, Exposed Method
        /// </summary>
        eBACnetObjectTypes IFXBACnetObject.Type
        {
            get { return _objImp.Type; }
        }
        /// <summary>
        /// BACnet Object Identifier of the device, Exposed Method
        /// </summary>
        int IFXBACnetObject.Identifier
        {
            get { return _objImp.Identifier; }
        }
        /// <summary>
        /// Flag to express whether the object can be removed from the device, Exposed Method
        /// </summary>
        bool IFXBACnetObject.CanBeRemoved
        {
            get { return _objImp.CanBeRemoved; }
        }
        /// <summary>
        /// Flag to express whether the object can be renamed, Exposed Method
        /// </summary>
        bool IFXBACnetObject.CanBeRenamed
        {
            get { return _objImp.CanBeRenamed; }
        }
        /// <summary>
        /// Flag express whether the BACnet Object can be mapped to a FX Network (item)
        /// For this class, this is always true
        /// </summary>
        bool IFXBACnetObject.IsFxMappable
        {
            get { return _objImp.IsFxMappable; }
        }
        /// <summary>
        /// Flag to express whether the object has been mapped to an item in the FX network
        /// or in the case of the log objects such as that the object as a device.
        /// </summary>
        bool IFXBACnetObject.IsMapped
        {
            get { return _objImp.IsMapped; }
        }
        /// <summary>
        /// Sets a flag to indicate that the object is a part of the currently loaded project, this is
        /// used to set a flag to prevent creating dublicate objects in the workspace, Exposed Method
        /// </summary>
        /// <param name="flag"></param>
        void IFXBACnetObject.SetMappingFlag(bool flag)
        {
            _objImp.SetMappingFlag(flag);
        }
        /// <summary>
        /// Retrieve the list of BACnet Properties of the BACnet device which is supported and needs
        /// to be displayed in the workspace, Exposed Method
        /// </summary>
        List<FXBACnetProperty> IFXBACnetObject.DesignProperties
        {
            get { return _objImp.DesignProperties; }
        }
        /// <summary>
        /// Retrieve the BACnet Property by Identifier, Exposed Method
        /// </summary>
        /// <param name="Id">BACnet Property Identifier</param>
        /// <returns></returns>
        FXBACnetProperty IFXBACnetObject.GetPropertyById(eBACnetPropertyIdentifier Id)
        {
            return _objImp.GetPropertyById(Id);
        }
        /// <summary>
        /// Update the BACnet Property based on the item selected from the mappings, Exposed Method
        /// </summary>
        /// <param name="bacItmSup">Bacnet Items Supplier which provides the item associated with the BACnet Property</param>
        void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
        {
            IFXBACnetItemExt itemExt;

            // Needs PRESENT_VALUE among the design properties; if it was filtered out, the cast
            // and the Item read fail with a null reference.
            FXBACnetProperty pv = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
            IFXBACnetItemProperty itmProp = (IFXBACnetItemProperty)pv;
            // A present value with no mapped item, or with an item that is not an extended item,
            // leaves the schedule type unchanged.
            itemExt = itmProp.Item as IFXBACnetItemExt;
            if (itemExt != null)
            {
                IFXSchedulerObjectInfo schedulerObjInfo = (IFXSchedulerObjectInfo)itemExt.ObjectInfo;
                // SCHEDULE_TYPE is an FX identifier cast to the BACnet enum; it must be a design
                // property or the assignment below throws.
                FXBACnetProperty schType = ((IFXBACnetObject)this).GetPropertyById((eBACnetPropertyIdentifier)eFXBACnetPropertyIdentifier.SCHEDULE_TYPE);
                // The scheduler type enum is stored as its integer text, which is how
                // schedule-type values are held on the property.
                schType.Value.Value = Convert.ToInt32(schedulerObjInfo.Type).ToString();
            }
        }
    }
}
