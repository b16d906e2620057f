/*
 * Builds a device object from a template device: it copies the template's properties by reflection
 * and wraps each visible or compiled one in an FXBACnetProperty, with dedicated wrapper types for
 * location, UTC offset, daylight saving status, max masters and max info frames. The wrappers are
 * collected into a list handed to IFXBACnetObjImp, and every IFXBACnetObject member except
 * UpdateProperties delegates to that object, so Init must succeed before those members are used.
 * UpdateProperties then links the UTC offset and daylight saving status to the clock object's
 * items taken from the BACnet items supplier.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml.Serialization;

using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
    /// <summary>
    /// Device object of the profile: the controller settings the application may override and
    /// the clock items that give its UTC offset and daylight saving status.
    /// </summary>
    [Serializable]
    public class FXDevice : Device, IFXBACnetObject
    {
        /// <summary>
        /// Not set until Init's loop finishes; until then the delegating members below have nothing
        /// to read through.
        /// </summary>
        private IFXBACnetObject _objImp;

        /// <summary>
        /// Each property that reaches the default case overwrites this field, so it holds only the
        /// last such wrapper; lstProp keeps all of them.
        /// </summary>
        internal FXBACnetProperty _fxBacProp;
        internal FXBACnetProperty _location;
        internal FXBACnetProperty _utcOffset;
        internal FXBACnetProperty _daylightSavingStatus;
        internal FXBACnetProperty _maxMasters;
        internal FXBACnetProperty _maxInfoFrames;

        /// <summary>
        /// The object is not usable through IFXBACnetObject until Init has run.
        /// </summary>
        public FXDevice() { }

        /// <summary>
        /// Copies the template's properties and wraps the visible or compiled ones; returns false
        /// if any step fails.
        /// </summary>
        public bool Init(BACnetObject template)
        {
            bool ret = true;
            List<FXBACnetProperty> lstProp = new List<FXBACnetProperty>();
            // Any exception in the loop or in building _objImp is swallowed and reported as false,
            // and this call then does not set _objImp.
            try
            {
                // Each public property of the template's runtime type is copied onto this object
                // and then read back as a BACnetProperty; a property of any other type makes the
                // cast throw, so Init returns false.
                foreach (PropertyInfo propInfo in template.GetType().GetProperties())
                {
                    propInfo.SetValue(this, propInfo.GetValue(template, null), null);
                    BACnetProperty bacProp = (BACnetProperty)propInfo.GetValue(template, null);
                    // Only properties that are visible at design time or marked to be compiled get
                    // a wrapper; the others are copied but not listed.
                    if (bacProp.DesignQualifiers.IsVisible || bacProp.CompileQualifiers.ToBeCompiled)
                    {
                        PropertyInfo fxBacProp = null;
                        switch (bacProp.BACnetPropertyIdentifier)
                        {
                            case (int)eBACnetPropertyIdentifier.Location:
                                _location = new Location(bacProp);
                                // Passing FXBACnetProperty as the return type picks this class's
                                // new property rather than the hidden base property with the same
                                // name.
                                fxBacProp = this.GetType().GetProperty("Location", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.UTCOffset:
                                _utcOffset = new UTCOffset(bacProp);
                                fxBacProp = this.GetType().GetProperty("UTCOffset", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.DaylightSavingStatus:
                                _daylightSavingStatus = new DaylightSavingStatus(bacProp);
                                fxBacProp = this.GetType().GetProperty("DaylightSavingStatus", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.MaxMasters:
                                _maxMasters = new MaxMasters(bacProp);
                                fxBacProp = this.GetType().GetProperty("MaxMasters", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.MaxInfoFrames:
                                _maxInfoFrames = new MaxInfoFrames(bacProp);
                                fxBacProp = this.GetType().GetProperty("MaxInfoFrames", typeof(FXBACnetProperty));
                                break;
                            default:
                                _fxBacProp = new FXBACnetProperty(bacProp);
                                fxBacProp = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
                                break;
                        }

                        // Reads back, through the property, the field that was just set, so the
                        // listed wrapper is the same one stored in the field.
                        FXBACnetProperty curFXBacProp = (FXBACnetProperty)fxBacProp.GetValue(this, null);
                        lstProp.Add(curFXBacProp);
                        // Each listed wrapper gets this device as its Parent.
                        curFXBacProp.SetParent(this);
                    }
                }

                // The list follows the order in which the template's properties were enumerated.
                _objImp = new IFXBACnetObjImp(this, lstProp);
            }
            catch (Exception)
            {
                ret = false;
            }

            return ret;
        }

        #region Generic mapping support properties

        /// <summary>
        /// XmlIgnore keeps these wrapper properties out of the device's XML serialization.
        /// </summary>
        [XmlIgnore]
        public new FXBACnetProperty Location
        {
            get { return _location; }
            set { _location = value; }
        }

        [XmlIgnore]
        public new FXBACnetProperty UTCOffset
        {
            get { return _utcOffset; }
            set { _utcOffset = value; }
        }

        [XmlIgnore]
        public new FXBACnetProperty DaylightSavingStatus
        {
            get { return _daylightSavingStatus; }
            set { _daylightSavingStatus = value; }
        }

        [XmlIgnore]
        public new FXBACnetProperty MaxMasters
        {
            get { return _maxMasters; }
            set { _maxMasters = value; }
        }

        [XmlIgnore]
        public new FXBACnetProperty MaxInfoFrames
        {
            get { return _maxInfoFrames; }
            set { _maxInfoFrames = value; }
        }

        [XmlIgnore]
        public FXBACnetProperty FxBacProp
        {
            get { return _fxBacProp; }
            set { _fxBacProp = value; }
        }

        #endregion

        #region IFXBACnetObject implementation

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
            get { return _objImp.IsMapped; }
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
        /// Links the UTC offset and daylight saving status to the items of the clock object of the
        /// main device application; "1" marks a linked property, "0" one left unlinked.
        /// </summary>
        void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
        {
            IFXDTObjectInfo clockInfo = null;
            // The cast throws if the supplier is not a BACnetItemsSupplier, and only the first
            // IFXDTObjectInfo found is used.
            foreach (IFXObjectInfo objInfo in ((BACnetItemsSupplier)bacItmSup).FxObjectsInfo)
            {
                if (objInfo is IFXDTObjectInfo)
                {
                    clockInfo = (IFXDTObjectInfo)objInfo;
                    break;
                }
            }

            // With no clock object an empty key is passed, so both properties end up unlinked
            // unless the items contain an empty key.
            _linkClockItem(_utcOffset, bacItmSup, clockInfo == null ? string.Empty : clockInfo.RefUTCDifferenceKey);
            _linkClockItem(_daylightSavingStatus, bacItmSup, clockInfo == null ? string.Empty : clockInfo.RefDaylightSavingKey);
        }

        private void _linkClockItem(FXBACnetProperty prop, IBACnetItemsSupplier bacItmSup, string key)
        {
            // Properties the template did not wrap stay null and are skipped.
            if (prop == null)
                return;

            ((IFXBACnetItemProperty)prop).Item = null;
            // The property is reset before the lookup, so one linked by an earlier call becomes
            // unlinked when its key is no longer among the items.
            prop.Value.Value = "0";
            if (bacItmSup.FXBACnetItems.ContainsKey(key))
            {
                ((IFXBACnetItemProperty)prop).Item = bacItmSup.FXBACnetItems[key];
                prop.Value.Value = "1";
            }
        }
        #endregion
    }
}
