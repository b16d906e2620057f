/*
 * Wraps a BACnet file template so the FX mapping layer can use it, and derives the file type and
 * object identifier from an FX file id. Init copies each template property onto this instance and
 * wraps every visible or to-be-compiled one in a generic FX property. It hands that list to an
 * IFXBACnetObjImp instance, which answers all IFXBACnetObject members. UpdateProperties reads
 * FILE_ID, writes the matching eBACnetFileId member name into FileType, and sets ObjectIdentifier
 * for the application and zipped application cases.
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
    /// BACnetFile object class
    /// </summary>
    [Serializable]
    public class FXFile : File, IFXBACnetObject
    {
        #region Private memners
        
        /// <summary>
        /// Object identifiers that UpdateProperties writes for an Application and a
        /// ZippedApplication file type.
        /// </summary>
        const int FILE_APP_OBJ_ID = 2;
        const int FILE_ZIPPED_APP_OBJ_ID = 3;

        /// <summary>
        /// Serves all IFXBACnetObject members. It is assigned only after Init has processed every
        /// property without an exception.
        /// </summary>
        private IFXBACnetObject _objImp;
        #endregion

        #region Public members

        // Generic mapping support members
        internal FXBACnetProperty _fxBacProp;

        #endregion

        /// <summary>
        /// BACnetFile constructor
        /// </summary>
        public FXFile()
        {
            
        }

        #region Public methods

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
                // Each template property must hold a BACnetProperty; a null or other value throws,
                // and Init returns false.
                PropertyInfo[] props = template.GetType().GetProperties();

                foreach (PropertyInfo propInfo in props)
                {
                    propInfo.SetValue(this, propInfo.GetValue(template, null), null);

                    BACnetProperty bacProp = (BACnetProperty)propInfo.GetValue(template, null);
                    if (bacProp.DesignQualifiers.IsVisible ||
                        bacProp.CompileQualifiers.ToBeCompiled)
                    {
                        PropertyInfo fxBacProp = null;

                        // Unique, other are generic
                        _fxBacProp = new FXBACnetProperty(bacProp);
                        // Reading the wrapper back by name needs a public FXBACnetProperty
                        // property called FxBacProp. _fxBacProp keeps only the last wrapper, while
                        // the list keeps all of them.
                        fxBacProp = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));

                        FXBACnetProperty curFXBacProp = (FXBACnetProperty)fxBacProp.GetValue(this, null);
                        lstProp.Add(curFXBacProp);
                        curFXBacProp.SetParent(this);
                    }
                }

                _objImp = new IFXBACnetObjImp(this, lstProp);
            }
            catch (Exception)
            {
                // Any exception during copying or wrapping ends Init with false and no
                // implementation object.
                ret = false;
            }

            return (ret);
        }

        #region Generic mapping support properties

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
        /// The explicit interface members below all forward to _objImp.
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
            FXBACnetProperty curProp = ((IFXBACnetObject)this).GetPropertyById((eBACnetPropertyIdentifier)Items.eFXBACnetPropertyIdentifier.FILE_ID);
            // The FILE_ID value is text. Convert.ToInt32 below turns it into a number and throws
            // FormatException if it is not numeric.
            string id = curProp.Value.Value;

            FXBACnetProperty propFileType = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.FileType);

            // Enum.GetName gives the member name, or null when the number matches no eBACnetFileId
            // member. In that case neither branch below runs and ObjectIdentifier keeps its value.
            propFileType.Value.Value = Enum.GetName(typeof(eBACnetFileId), Convert.ToInt32(id));

            FXBACnetProperty propObjectIdentifier = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.ObjectIdentifier);

            // The comparison is by enum name. A FILE_ID equal to the value of
            // eBACnetFileId.Application yields FileType "Application" and ObjectIdentifier "2";
            // other defined file types leave ObjectIdentifier untouched.
            if (propFileType.Value.Value == eBACnetFileId.Application.ToString())
            {
                propObjectIdentifier.Value.Value = FILE_APP_OBJ_ID.ToString();
            }
            else if (propFileType.Value.Value == eBACnetFileId.ZippedApplication.ToString())
            {
                propObjectIdentifier.Value.Value = FILE_ZIPPED_APP_OBJ_ID.ToString();
            }
        }
        #endregion
    }
}
