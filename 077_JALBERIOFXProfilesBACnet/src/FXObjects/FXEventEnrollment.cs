/*
 * Wraps a BACnet event enrollment template so the FX mapping layer can use it, and keeps its event
 * data matched to the item it watches. Init copies every public property of the template onto this
 * instance by reflection. It wraps each visible or to-be-compiled property in an FX property: a
 * dedicated wrapper for object property reference, notification class and event parameters, and a
 * generic one for the rest. It hands that list to an IFXBACnetObjImp instance, which answers every
 * IFXBACnetObject member. UpdateProperties follows the referenced object's present-value item to
 * an FX event and copies that event's id and states into this object.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

using JALBERIO.BACnet.Core;
using BACnetProperty = JALBERIO.BACnet.Core.BACnetProperty;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using System.Reflection;

namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{
    /// <summary>
    /// BACnetEventEnrollment class
    /// </summary>
    [Serializable]
    public class FXEventEnrollment : EventEnrollment, IFXBACnetObject
    {
        #region Private memners
        /// <summary>
        /// Every IFXBACnetObject call goes here. It is set only at the end of a successful Init, so
        /// those members need Init to have returned true first.
        /// </summary>
        private IFXBACnetObject _objImp;

        #endregion

        #region Public members

        // Generic mapping support members
        internal FXBACnetProperty _fxBacProp;
        /// <summary>
        /// Each field holds the latest wrapper built for its identifier and backs the public
        /// property of the same purpose. Init reads the wrapper back through that property by name.
        /// </summary>
        internal FXBACnetProperty _objectPropertyReference;
        internal FXBACnetProperty _eventParameters;
        internal FXBACnetProperty _notificationClass;

        #endregion

        #region Public methods

        /// <summary>
        /// BACnetEventEnrollment constructor
        /// </summary>
        public FXEventEnrollment()
        {
            
        }

        /// <summary>
        /// Initializes FX BACnet internal data
        /// </summary>
        /// <param name="template">BACnet template to construct the object</param>
        /// <returns></returns>
        public bool Init(BACnetObject template)
        {
            bool ret = true;

            List<FXBACnetProperty> lstProp = new List<FXBACnetProperty>();

            try
            {
                // Every public property of the template's runtime type is copied and must hold a
                // BACnetProperty. A null or other value throws, and Init returns false.
                PropertyInfo[] props = template.GetType().GetProperties();

                foreach (PropertyInfo propInfo in props)
                {
                    // Copies the template's value onto this instance before it is wrapped.
                    propInfo.SetValue(this, propInfo.GetValue(template, null), null);

                    BACnetProperty bacProp = (BACnetProperty)propInfo.GetValue(template, null);
                    // Only properties shown at design time or marked for compilation get an FX
                    // wrapper. The rest are copied but left out of the list.
                    if (bacProp.DesignQualifiers.IsVisible ||
                        bacProp.CompileQualifiers.ToBeCompiled)
                    {
                        PropertyInfo fxBacProp = null;

                        switch (bacProp.BACnetPropertyIdentifier)
                        {
                            case (int)eBACnetPropertyIdentifier.ObjectPropertyReference:
                                _objectPropertyReference = new ObjectPropertyReference(bacProp);
                                // The wrapper is read back through the public property named here.
                                // If that name stops matching an FXBACnetProperty property,
                                // GetProperty returns null, GetValue below throws and Init returns
                                // false.
                                fxBacProp = this.GetType().GetProperty("ObjectPropertyReference", typeof(FXBACnetProperty));
                                break;

                            case (int)eBACnetPropertyIdentifier.NotificationClass:
                                _notificationClass = new NotificationClassProp(bacProp);
                                fxBacProp = this.GetType().GetProperty("NotificationClassProperty", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.EventParameters:
                                _eventParameters = new EventParameters(bacProp);
                                fxBacProp = this.GetType().GetProperty("EventParameters", typeof(FXBACnetProperty));
                                break;

                            default:
                                // Overwritten for each generic property, so after Init this field
                                // holds only the last one; the list keeps them all.
                                _fxBacProp = new FXBACnetProperty(bacProp);
                                fxBacProp = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
                                break;
                        }

                        FXBACnetProperty curFXBacProp = (FXBACnetProperty)fxBacProp.GetValue(this, null);
                        lstProp.Add(curFXBacProp);
                        // Links the wrapper back to this object before the list goes to the
                        // implementation object.
                        curFXBacProp.SetParent(this);
                    }
                }

                // Reached only when the loop finishes; any exception above leaves _objImp unset.
                _objImp = new IFXBACnetObjImp(this, lstProp);
            }
            catch (Exception)
            {
                // The failure shows only in the return value; the exception itself is dropped.
                ret = false;
            }

            return (ret);
        }

        #region Generic mapping support properties

        [XmlIgnore]
        public FXBACnetProperty ObjectPropertyReference
        {
            get { return (_objectPropertyReference); }
            set { _objectPropertyReference = value; }
        }

        [XmlIgnore]
        public FXBACnetProperty NotificationClassProperty
        {
            get { return (_notificationClass); }
            set { _notificationClass = value; }
        }

        [XmlIgnore]
        public FXBACnetProperty EventParameters
        {
            get { return (_eventParameters); }
            set { _eventParameters = value; }
        }
        
        [XmlIgnore]
        public FXBACnetProperty FxBacProp
        {
            get { return (_fxBacProp); }
            set { _fxBacProp = value; }
        }

        #endregion

        #endregion

        #region IFXBACnetObject implementation

        /// <summary>
        /// Each explicit IFXBACnetObject member below forwards to _objImp, which was built from the
        /// property list of Init.
        /// </summary>
        string IFXBACnetObject.Name
        {
            get
            {
                return (_objImp.Name);
            }
        }

        eBACnetObjectTypes IFXBACnetObject.Type
        {
            get
            {
                return (_objImp.Type);
            }
        }

        int IFXBACnetObject.Identifier
        {
            get
            {
                return (_objImp.Identifier);
            }
        }

        bool IFXBACnetObject.CanBeRemoved
        {
            get
            {
                return (_objImp.CanBeRemoved);
            }
        }

        bool IFXBACnetObject.CanBeRenamed
        {
            get
            {
                return (_objImp.CanBeRenamed);
            }
        }

        bool IFXBACnetObject.IsFxMappable
        {
            get
            {
                return (_objImp.IsFxMappable);
            }
        }

        bool IFXBACnetObject.IsMapped
        {
            get
            {
                return (_objImp.IsMapped);
            }
        }

        void IFXBACnetObject.SetMappingFlag(bool flag)
        {
            _objImp.SetMappingFlag(flag);
        }

        List<FXBACnetProperty> IFXBACnetObject.DesignProperties
        {
            get
            {
                return (_objImp.DesignProperties);
            }
        }

        FXBACnetProperty IFXBACnetObject.GetPropertyById(eBACnetPropertyIdentifier Id)
        {
            return (_objImp.GetPropertyById(Id));
        }

        void IFXBACnetObject.UpdateProperties(IBACnetItemsSupplier bacItmSup)
        {
            // Nothing changes unless the object property reference points at an object. That
            // object's present-value item then supplies the key into the supplier's event table.
            FXBACnetProperty refInstanceProp = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference);
            IFXBACnetObject refedObject = ((IFXBACnetObjectProperty)refInstanceProp).BACnetObject;

            if (refedObject != null)
            {
                IFXBACnetItemProperty refedInstanceProp = (IFXBACnetItemProperty)refedObject.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);

                if (refedInstanceProp.Item != null)
                {
                    // EVENT_ID is an FX identifier cast into the BACnet identifier enum so it can
                    // be looked up like any other property. It receives the matching event's Id as
                    // text.
                    refInstanceProp = ((IFXBACnetObject)this).GetPropertyById((eBACnetPropertyIdentifier)Items.eFXBACnetPropertyIdentifier.EVENT_ID);

                    if (bacItmSup.FXBACnetEvents.ContainsKey(refedInstanceProp.Item.Key))
                    {
                        IFXBACnetEvent evt = (IFXBACnetEvent)bacItmSup.FXBACnetEvents[refedInstanceProp.Item.Key];
                        refInstanceProp.Value.Value = evt.Id.ToString();
                    }

                    // This lookup again uses the key of the referenced present-value item, not an
                    // item of the event parameters property.
                    refInstanceProp = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.EventParameters);

                    if (bacItmSup.FXBACnetEvents.ContainsKey(refedInstanceProp.Item.Key))
                    {
                        IFXBACnetEvent evt = (IFXBACnetEvent)bacItmSup.FXBACnetEvents[refedInstanceProp.Item.Key];
                        ((IFXBACnetStatesProperty)refInstanceProp).States.Clear();

                        foreach (var state in evt.EventStates)
                        {
                            ((FXBACnetStatesProperty)refInstanceProp).AddState(state);
                        }
                    }
                }
            }
        }
        #endregion
    }
}
