using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Items;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using System.Xml.Serialization;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
    
    /// <summary>
    /// Wraps a BACnet notification class template for the design workspace and hands every
    /// IFXBACnetObject member to an IFXBACnetObjImp built in Init, so those members need Init to
    /// have succeeded first.
    /// </summary>
    [Serializable()]
    public class FXNotificationClass : NotificationClass, IFXBACnetObject
    {
        internal const string NC_ACK_REQUIRED_NAME = "NC_AckRequired";
        internal const string NC_ACK_NOT_REQUIRED_NAME = "NC_AckNotRequired";

        private IFXBACnetObject _objImp;
        internal FXBACnetProperty _fxBacProp;
        internal FXBACnetProperty _priority;

        public FXNotificationClass() { }

        /// <summary>
        /// Copies every public property of the template onto this object and wraps the visible or
        /// compiled ones as design properties; returns false instead of throwing if any step fails.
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
                    // Every public property of the template's runtime type is set on this object,
                    // so the template must be of a type whose properties all exist here and are
                    // writable.
                    o.SetValue(this, o.GetValue(template, null), null);
                    // The cast assumes every public property of the template is a BACnetProperty;
                    // any other property type makes the cast fail and Init return false.
                    BACnetProperty p = (BACnetProperty)o.GetValue(template, null);
                    // Only properties shown in the workspace or sent to the compiler become design
                    // properties; the rest are copied but get no wrapper.
                    if (p.DesignQualifiers.IsVisible || p.CompileQualifiers.ToBeCompiled)
                    {
                        System.Reflection.PropertyInfo f = null;
                        switch (p.BACnetPropertyIdentifier)
                        {
                            case (int)eBACnetPropertyIdentifier.Priority:
                                _priority = new Priority(p);
                                f = this.GetType().GetProperty("Priority", typeof(FXBACnetProperty));
                                break;
                            default:
                                // The default case reuses one field, so _fxBacProp holds only the
                                // last generic property, but each wrapper is already in the list
                                // before the next one overwrites it.
                                _fxBacProp = new FXBACnetProperty(p);
                                f = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
                                break;
                        }
                        // The wrapper is read back through the named public property, so renaming
                        // Priority or FxBacProp makes GetProperty return null and Init return
                        // false.
                        FXBACnetProperty fp = (FXBACnetProperty)f.GetValue(this, null);
                        _designPropertyList.Add(fp);
                        fp.SetParent(this);
                    }
                }
            
                // The wrapper sorts this list into visualization order, which is the order
                // DesignProperties returns.
                _objImp = new IFXBACnetObjImp(this, _designPropertyList);
            }
            catch (Exception ex)
            {
                // Any failure leaves _objImp unset, so the interface members below throw a null
                // reference until Init succeeds.
                ret = false;
            }
            return ret;
        }

        [XmlIgnore()]
        public FXBACnetProperty Priority
        {
            get { return _priority; }
            set { _priority = value; }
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
        }
    }
}
