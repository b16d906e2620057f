/*
 * Holds one BACnet profile for a single application and device, and gives a configuration UI the
 * operations to edit, synchronize, document and compile it. Initialize must run first, because it
 * creates the profile manager, the type builder and the per-device object limits that every later
 * call uses. Each public entry point builds the network profile and items supplier from the
 * application XML before it loads the profile XML, because loading writes a clone into
 * _netProfile. Editing methods change the working copy in _BACnetProfile, while
 * _netProfile.ProtocolProfile keeps a separate clone that only _applyChangesToProfile refreshes
 * and _saveBACnetProfile serializes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using JALBERIO.FX.Compilers;
using JALBERIO.FX.Compilers.BACnet;
using JALBERIO.FX.Compilers.BACnet.Interfaces;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.FX.Profiles.BACnet.Configuration;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Applications.Data.Serializers;
using JALBERIO.FX.Types;
using JALBERIO.BACnet.Core;
using System.Windows.Forms;
using JALBERIO.Common.Network;
using System.Xml;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.UI.BACnet
{
    public class PlugInServer 
    {
       
        #region Fields
        private DBConnections _dbPaths = null;
        private IBACnetProfileManager _profMan = null;
        private IBACnetItemsSupplier _itemsSupplier = null;
        /// <summary>
        /// Set by _createBACnetItemsSupplier. Its ProtocolProfile is the copy that gets saved,
        /// which is kept apart from the working copy in _BACnetProfile.
        /// </summary>
        private NetworkProfile _netProfile = null;
        private TypeBuilderEx _typeBuilder = null;
        /// <summary>
        /// Working copy that the protected editing methods change; it is replaced each time
        /// _loadBACnetProfile runs.
        /// </summary>
        private IBACnetProfile _BACnetProfile = null;
        protected string _appName = null;
        protected string _devName = null;
        protected string _fwVersion = null;
        /// <summary>
        /// Called with true after each edit. Apart from _loadBACnetProfile, callers invoke it
        /// without a null check, so it must be assigned before any editing method runs.
        /// </summary>
        protected EnabledApplyButton EnabledApplyButton;
        /// <summary>
        /// Receives the current object count of the working profile after loads, additions and
        /// successful removals. Only _loadBACnetProfile checks it for null.
        /// </summary>
        protected GetNumOfObjects GetNumOfObjects;
        #endregion

        #region Public Methods
        public void Initialize(string appName, string devName, string fwVersion, string UoM, string dbPath, bool isDebugMode)
        {
            _appName = appName;
            _devName = devName;
            _fwVersion = fwVersion;
            _dbPaths = new DBConnections(dbPath, isDebugMode);
            _profMan = new BACnetProfileManager();
            // Enum.Parse is case-sensitive and throws ArgumentException if UoM is not a
            // MeasureSystem member name.
            _profMan.MeasureSystem = (MeasureSystem)Enum.Parse(typeof(MeasureSystem), UoM);
            _typeBuilder = TypeBuilderEx.GetInstance(_dbPaths.SNVTFile);


            //BUILD LIMIT OBJECTS
            BACnetConfiguration.GetInstance().BuildObjectsLimit(_devName);

        }

        /// <summary>
        /// Synchronize each BACnetObject's References with that application.
        /// </summary>
        /// <param name="BACnetAppStream">Xml stream with all the application.</param>
        /// <param name="BACnetProfileStream">Xml stream with the profile to synchronize.</param>
        public void Synchronize(string BACnetAppStream, ref string BACnetProfileStream)
        {
            // The order matters: the first call sets _netProfile, which the load step writes into.
            // If the application stream is empty, the previous _netProfile and supplier are kept.
            _createBACnetItemsSupplier(BACnetAppStream);
            _loadBACnetProfile(BACnetProfileStream);
            // The returned XML is serialized from the clone held in _netProfile, not directly from
            // the working profile.
            BACnetProfileStream = _saveBACnetProfile();
        }
        public void GenerateDocumentation(string BACnetAppStream, string BACnetProfileStream, string fileName)
        {
            _createBACnetItemsSupplier(BACnetAppStream);
            _loadBACnetProfile(BACnetProfileStream);
            _generateDocumentation(fileName);
        }
        public void Compile(string CompilingInfoStream, string BACnetAppStream, ref string BACnetStream, ref string logger)
        {
            XmlDocument xmlCompileInfo = new XmlDocument();
            // Turning off the resolver stops DTDs and external entities in the input from being
            // fetched.
            xmlCompileInfo.XmlResolver = null;
            BACnetCompilerManager bacnetCompMgr = null;
            IBACnetCompilerInfo compilingInfo = null;
            StringBuilder bacnetCode = new StringBuilder();
            BACnetCompiler bacnetCompiler = new BACnetCompiler();

            xmlCompileInfo.LoadXml(CompilingInfoStream);
            CompileDictionary _compileInfo = new CompileDictionary((XmlNode)xmlCompileInfo.DocumentElement);

            _createBACnetItemsSupplier(BACnetAppStream);
            // BACnetStream is read here as the profile XML and later overwritten with the
            // generated code, so callers pass the profile in and get the code out through the same
            // argument.
            _loadBACnetProfile(BACnetStream);
            bacnetCompMgr = new BACnetCompilerManager();
            compilingInfo = bacnetCompMgr.BuildCompilingInfo(_BACnetProfile, _compileInfo, _typeBuilder);
            bacnetCompiler.Compile(compilingInfo, true, ref bacnetCode);
            BACnetStream = bacnetCode.ToString();
            // The compile log is returned separately from the code through the logger argument.
            logger = bacnetCompiler.GetCompilingLog().ToString();
        }
        public string DeviceSupported(string deviceName)
        {
            return BACnetConfiguration.GetInstance().GetSupportedDevice(deviceName);
        }
        
        #endregion

        #region Internal Properties
        /// <summary>
        /// Throws NullReferenceException if no profile has been loaded yet.
        /// </summary>
        internal List<IFXBACnetObject> BACnetObjects
        {
            get
            {
                return _BACnetProfile.FXBACnetObjs;
            }
        }
        #endregion

        #region Protected Methods

        protected List<IBACnetObjTemplate> _createBACnetObjectsTemplate()
        {
            return _profMan.GetObjsTemplate;
        }
        protected IFXBACnetObject _createBACnetObject(eBACnetObjectTypes objType)
        {
            IFXBACnetObject obj = _profMan.CreateObject(objType);
            // The new object joins the working profile only; the saved copy changes only when
            // _applyChangesToProfile is called.
            _BACnetProfile.AddObject(obj);
            this.GetNumOfObjects(_BACnetProfile.FXBACnetObjs.Count);
            this.EnabledApplyButton(true);
            return obj;
        }
        protected bool _removeBACnetObject(IFXBACnetObject obj)
        {
            // The apply button is enabled before the outcome is known, so a failed removal still
            // marks the profile as changed.
            this.EnabledApplyButton(true);
            if (_BACnetProfile.RemoveObject(obj))
            {
                this.GetNumOfObjects(_BACnetProfile.FXBACnetObjs.Count);
                return true;
            }
            else
                return false;
        }
        protected bool _renameBACnetObject(string name, IFXBACnetObject obj)
        {
            this.EnabledApplyButton(true);
            if (_BACnetProfile.RenameObject(name, obj))
            {
                return true;
            }
            else
                return false;
        }
        protected void _updateMappedObject(IFXBACnetObject obj)
        {
            _BACnetProfile.UpdateMappedObject(obj); 
        }

        /// <summary>
        /// Returns true when an EventEnrollment or Schedule object in the profile refers to obj
        /// through its object property reference. The comparison is by reference, not by name or
        /// identifier.
        /// </summary>
        protected bool _hasFatherObject(IFXBACnetObject obj)
        {
            bool result = false;
            IFXBACnetObject fatherObj = null;
            foreach(IFXBACnetObject _obj in this.BACnetObjects) 
            {
                if (_obj.Type == eBACnetObjectTypes.EventEnrollment)
                    fatherObj = ((IFXBACnetObjectProperty)_obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference)).BACnetObject;
                else if (_obj.Type == eBACnetObjectTypes.Schedule)
                    fatherObj = ((IFXBACnetObjectProperty)_obj.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences)).BACnetObject;

                if (fatherObj == obj)
                {
                    result = true;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Only a mapped Schedule can qualify. It counts as alternate when the key of its
        /// WeeklySchedule item equals the RefAlternateEventKey stored with its PresentValue item.
        /// If neither property has an item, both keys stay empty and the method returns true.
        /// </summary>
        protected bool _IsAlternateSchedule(IFXBACnetObject obj)
        {
            string mainKey = string.Empty;
            string alternateKey = string.Empty;
            IFXBACnetItemProperty itemProp;
            bool result = false;

            if (obj.Type == eBACnetObjectTypes.Schedule && obj.IsMapped)
            {
                //Main Schedule Key
                itemProp = (IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule);
                if (itemProp.Item != null)
                    mainKey = itemProp.Item.Key;

                //Alternate Schedule Key
                itemProp = (IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                if (itemProp.Item != null)
                    alternateKey = ((IFXSchedulerObjectInfo)((IFXBACnetItemExt)itemProp.Item).ObjectInfo).RefAlternateEventKey;

                if (mainKey == alternateKey)
                    result = true;
            }
            return result;
        }
        /// <summary>
        /// The button is enabled whether or not the profile accepts the new identifier.
        /// </summary>
        protected bool _changeObjectIdentifier(int id, IFXBACnetObject obj)
        {
            this.EnabledApplyButton(true);
            if (_BACnetProfile.ChangeObjectIdentifier(id, obj))
            {
                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// Rebuilds the working profile from XML. When the stream is empty, it creates a new
        /// profile in the current measure system with one Device object.
        /// </summary>
        protected void _loadBACnetProfile(string BACnetProfileStream)
        {
            IBACnetProfile _clonon = null;

            if (!string.IsNullOrEmpty(BACnetProfileStream))
            {
                XmlDocument _xdoc = new XmlDocument();
                _xdoc.XmlResolver = null;
                _xdoc.LoadXml(BACnetProfileStream);
                // SelectSingleNode on the document matches only a root element named
                // BACnetProfile. Otherwise null is passed to Load.
                _BACnetProfile = _profMan.Load((XmlElement)_xdoc.SelectSingleNode("BACnetProfile"));
                _clonon = _BACnetProfile.Clone;
            }
            else
            {
                _BACnetProfile = _profMan.Create((eMeasureSystem)_profMan.MeasureSystem);
                // The clone is taken before the Device object is added, so the stored copy lacks
                // it until changes are applied.
                _clonon = _BACnetProfile.Clone;
                _BACnetProfile.AddObject(_profMan.CreateObject(eBACnetObjectTypes.Device));
            }

            // Update runs on the working profile after cloning, so its changes also reach the
            // stored copy only through _applyChangesToProfile.
            _profMan.Update(_BACnetProfile, _appName, _devName);
            // Throws NullReferenceException if _createBACnetItemsSupplier has never built a
            // network profile.
            _netProfile.ProtocolProfile = (IProtocolProfile)_clonon;

            if (this.GetNumOfObjects != null)
            {
                this.GetNumOfObjects(_BACnetProfile.FXBACnetObjs.Count);
            }

        }
        protected string _saveBACnetProfile()
        {
            // If the serializer returns null, the method returns an empty string.
            XmlElement _el = (XmlElement)new ApdBACnetProfileSerializer().Serialize((IBACnetProfile)_netProfile.ProtocolProfile);
            if (_el != null)
            {
                return _el.OuterXml;
            }
            else
                return String.Empty;
        }
        protected void _applyChangesToProfile()
        {
            // Replaces the stored copy with a fresh clone of the working profile. This is the only
            // point where edits become visible to _saveBACnetProfile.
            _netProfile.ProtocolProfile = (IProtocolProfile)_BACnetProfile.Clone;
        }

        protected void _changePropertyValue(FXBACnetProperty fxProp, object value)
        {
            _changePropertyValue(fxProp, value, false);
        }
        /// <summary>
        /// Writes value into the property according to its kind. An explicitly linked item property
        /// takes an IFXBACnetItem and stores its key plus the item itself; other item properties
        /// store value as text. An object property stores the object's identifier as text. A
        /// non-associable property stores the text and, for device properties, sets
        /// ApplicationOverride from writable. A null value throws on ToString in the text branches.
        /// </summary>
        protected void _changePropertyValue(FXBACnetProperty fxProp, object value, bool writable)
        {
            IFXBACnetObject parentObj = null;
            IFXBACnetAssociableProperty associableProp = null;
            IFXBACnetItem _item;
            IFXBACnetObject _obj;

            parentObj = fxProp.Parent;
            associableProp = fxProp as IFXBACnetAssociableProperty;

            if (associableProp != null)
            {
                if (fxProp is IFXBACnetItemProperty)
                {
                    if (associableProp.IsExplicitLink)
                    {
                        if (value is IFXBACnetItem)
                        {
                            _item = (IFXBACnetItem)value;
                            fxProp.Value.Value = _item.Key;
                            ((IFXBACnetItemProperty)fxProp).Item = _item;
                        }
                        // Commandable is set for switch item properties even when value is not an
                        // item and no link changes.
                        if (fxProp is IFXSwBACnetItemProperty)
                        {
                            ((IFXSwBACnetItemProperty)fxProp).Commandable = writable;
                        }

                    }
                    else
                        fxProp.Value.Value = value.ToString();

                }
                else if (fxProp is IFXBACnetObjectProperty)
                {
                    // The cast throws InvalidCastException if value is not an IFXBACnetObject.
                    _obj = (IFXBACnetObject)value;
                    fxProp.Value.Value = _obj.Identifier.ToString();
                    ((IFXBACnetObjectProperty)fxProp).BACnetObject = _obj;
                }
            }
            else
            {
                fxProp.Value.Value = value.ToString();

                // Reliability
                if (fxProp is IFXBACnetDeviceProperty)
                {
                    ((IFXBACnetDeviceProperty)fxProp).ApplicationOverride = writable;
                }
            }


            // Properties that have related properties make the parent object recompute them from
            // the items supplier, and then its units are set again for the current measure system.
            if (((BACnetProperty)fxProp).DesignQualifiers.HasRelatedProperty)
            {
                parentObj.UpdateProperties(_itemsSupplier);
                if (parentObj is IUoMDependentObject)
                {
                    ((IUoMDependentObject)parentObj).SetUnitOfMeausure((eMeasureSystem)_profMan.MeasureSystem);
                }
            }
            this.EnabledApplyButton(true);
        }
        protected void _changePropertyState(FXBACnetProperty fxProp, object value, IState state)
        {
            IFXBACnetStatesProperty fxStatesProp = (IFXBACnetStatesProperty)fxProp;
            // The value is always stored as its string form. A null value throws.
            fxStatesProp.ChangeStateValue((IState)state, value.ToString());
        }
        /// <summary>
        /// Returns null instead of throwing when the key is not in the supplier.
        /// </summary>
        protected IFXBACnetItem _getItemByKey(string key)
        {
            IFXBACnetItem _item = null;
            if (_itemsSupplier.FXBACnetItems.ContainsKey(key))
                _item = _itemsSupplier.FXBACnetItems[key];
            return _item;
        }
        protected MeasureSystem _measureSystem()
        {
            return _profMan.MeasureSystem;
        }
        /// <summary>
        /// Changes the manager's system and converts every unit-dependent object in the working
        /// profile. The stored copy keeps its old units until changes are applied.
        /// </summary>
        protected void _changeMeausureSystem(MeasureSystem measureSystem)
        {
            this.EnabledApplyButton(true);
            _profMan.MeasureSystem = measureSystem;

            foreach (IFXBACnetObject obj in _BACnetProfile.FXBACnetObjs)
            {
                if (obj is IUoMDependentObject)
                {
                    ((IUoMDependentObject)obj).SetUnitOfMeausure((eMeasureSystem)measureSystem);
                }
            }
        }
        protected void _createBACnetItemsSupplier(string networkProfileStream)
        {
            if (!string.IsNullOrEmpty(networkProfileStream))
            {
                XmlDocument doc = new XmlDocument();
                doc.XmlResolver = null;
                doc.LoadXml(networkProfileStream);

                ApdNewNetworkProfileBuilder builder = new ApdNewNetworkProfileBuilder(_typeBuilder);
                // Only the ApplicationProfile under Configuration is used to build the network
                // profile. The items, with the info of the objects they are linked to, and the
                // events come from the whole application.
                _netProfile = builder.Build((XmlElement)doc.SelectSingleNode("//Configuration/ApplicationProfile"));

                // The same application XML is encoded again as UTF-8 and parsed a second time as a
                // whole application, so the items supplier sees every item and event, not just the
                // ApplicationProfile section.
                _itemsSupplier = _profMan.BuildItemsSupplier(new ApdManager().LoadApplication(new MemoryStream(Encoding.UTF8.GetBytes(networkProfileStream)), new ParseContext(false), null));
            }
        }
        protected BACnetMappableItems _createMappableItems()
        {
            return new BACnetMappableItems(_itemsSupplier);
        }


        /// <summary>
        /// Lists every mandatory associable design property that is not yet associated, as object
        /// name, object type and property name. It returns an empty list when all links are set.
        /// </summary>
        protected List<MissingLink> _getMissingLinks()
        {
            List<MissingLink> lstMissingLinks = new List<MissingLink>();
            foreach (IFXBACnetObject _obj in _BACnetProfile.FXBACnetObjs)
            {
                foreach (FXBACnetProperty _prop in _obj.DesignProperties)
                {
                    IFXBACnetAssociableProperty _link = _prop as IFXBACnetAssociableProperty;
                    if (_link != null && _link.IsMandatoryLink)
                    {
                        if (!_link.IsAssociated)
                        {
                            MissingLink _missingLink = new MissingLink(_obj.Name, _obj.Type, _prop.Name);
                            lstMissingLinks.Add(_missingLink);
                        }
                    }
                }
            }
            return lstMissingLinks;
        }

        /// <summary>
        /// Returns true when no room is left for another object of the type. For example, a limit
        /// of 10 with 10 existing objects gives 10 - 10 = 0, so the result is true; with 9 objects
        /// it gives 1, so the result is false. A limit of 0 always returns true.
        /// </summary>
        protected bool _exceedLimit(eBACnetObjectTypes type)
        {
            int actualObjects = 0;
            int limit = 0;
            bool result = true;

            // Getting the actual number of object of that type
            foreach (IFXBACnetObject _obj in _BACnetProfile.FXBACnetObjs)
            {
                if (_obj.Type == type)
                {
                    actualObjects++;
                }
            } 

            // Getting limit
            limit = BACnetConfiguration.GetInstance().GetObjectLimit(type);
            if ((limit - actualObjects) > 0)
            {
                result = false;
            }
            return result;
        }

        protected void _generateDocumentation(string fileName)
        { 
            // The wait cursor is set here and is not reset by this method.
            Cursor.Current = Cursors.WaitCursor;

            try
            {
                _BACnetProfile.GenerateDocumentation(_appName, fileName);
            }
            catch (Exception Ex)
            {
                // Rethrows as a plain Exception that carries only the message, so the original
                // exception type, stack trace and inner exception are lost to callers.
                throw new Exception(Ex.Message);
            }
        }

        #endregion
    }
}
