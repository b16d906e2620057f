/*
 * Resolves text references from a skin into live application items and hands them out wrapped as
 * skin variables that carry a unit system. RetrieveItem parses the reference into an APDRefUri.
 * Its level picks a network, device or object lookup, and its type says whether a whole item or a
 * nested struct field is wanted. Wrappers are cached by ID in _skinVars, so repeated references
 * with one ID share one variable, and setting UnitsOfMeasure pushes the new system to every cached
 * wrapper. Temporary variables can overwrite an item's value by ID, where the text "Invalid"
 * resets the item instead.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.Common.Events;

using JALBERIO.Common.UoM;

using JALBERIO.Skin.RefUri;
using System.Runtime.CompilerServices;

namespace JALBERIO.FXBuilder.Plugin.Express.DataProvider
{
    public class ExpressSkinDataProvider : IDataProvider
    {
        private const string OBJ_INVALID = "!";
        #region Constructors
        public ExpressSkinDataProvider(IApplication app)
        {
            _app = app;
            _skinVars = new List<SkinVariable>();
            _tempSkinVars = new List<SkinVariable>();
        }

        #endregion

        #region Event handlers

        #endregion

        #region Private variables & properties

        private IApplication _app;
        /// <summary>
        /// Holds the enum's default value until UnitsOfMeasure is set, and new wrappers copy
        /// whatever it holds at creation.
        /// </summary>
        private eMeasureSystem _eUoMSet;
        /// <summary>
        /// Cache of wrappers handed out by RetrieveItem, looked up by ID; no code here removes
        /// entries.
        /// </summary>
        List<SkinVariable> _skinVars;
        /// <summary>
        /// Value overrides keyed by ID, read by RetrieveItem each time a reference with an ID is
        /// resolved.
        /// </summary>
        List<SkinVariable> _tempSkinVars;

        #endregion

        #region Private methods

        /// <summary>
        /// Dispatches on the reference level, and every unhandled level or type throws. Item and
        /// APObjectProperty types return the whole item, while Field and APObjectField walk into
        /// struct fields through the sub-indexes. Each index goes through Convert.ToInt16, which
        /// throws OverflowException for values above 32767.
        /// </summary>
        IApplicationItem _retrieveItem(APDRefUri refUri)
        {
            IApplicationItem oRetValue = null;

            switch (refUri.Level)
            {
                case APDRefUri.APDRequestLevel.Network:
                    short shNetItemIndex = Convert.ToInt16(refUri.Index);
                    if (refUri.Type == APDRefUri.APDRequestType.Item)
                        oRetValue = _retrieveItemFromNetwork(_app.NetworkProfile, eItemCategory.NetInfo, shNetItemIndex, null);
                    else if (refUri.Type == APDRefUri.APDRequestType.Field)
                    {
                        short[] shSubIndexes = _convertArray(refUri.SubIndexes);
                        oRetValue = _retrieveItemFromNetwork(_app.NetworkProfile, eItemCategory.NetInfo, shNetItemIndex, shSubIndexes);
                    }
                    else
                        throw new Exception("ExpressSkinDataProvider_retrieveItem: network item type to manage");
                    break;

                case APDRefUri.APDRequestLevel.Device:
                    short shDevIndex = Convert.ToInt16(refUri.DeviceIndex);
                    // The device index is a position in the enumeration order of
                    // DeviceApplications. An out-of-range index gives a null profile, which then
                    // yields a null item.
                    IProfile<IDeviceItem> oDevAppProfile = _retrieveDeviceProfile(_app.DeviceApplications, shDevIndex);

                    shNetItemIndex = Convert.ToInt16(refUri.Index);
                    if (refUri.Type == APDRefUri.APDRequestType.Item)
                        oRetValue = _retrieveItemFromDeviceProfile(oDevAppProfile, shNetItemIndex, null);
                    else if (refUri.Type == APDRefUri.APDRequestType.Field)
                    {
                        short[] shSubIndexes = _convertArray(refUri.SubIndexes);
                        oRetValue = _retrieveItemFromDeviceProfile(oDevAppProfile, shNetItemIndex, shSubIndexes);
                    }
                    else
                        throw new Exception("ExpressSkinDataProvider_retrieveItem: device item type to manage");

                    break;

                case APDRefUri.APDRequestLevel.Object:
                    shDevIndex = Convert.ToInt16(refUri.DeviceIndex);
                    short shObjectIndex = Convert.ToInt16(refUri.ObjectIndex);
                    JALBERIO.Common.Objects.IAppObject oAppObj = _retrieveAppObject(_app.DeviceApplications, shDevIndex, shObjectIndex);

                    shNetItemIndex = Convert.ToInt16(refUri.Index);
                    if (refUri.Type == APDRefUri.APDRequestType.APObjectProperty)
                        oRetValue = _retrieveItemFromAppObj(oAppObj, shNetItemIndex, null);
                    else if (refUri.Type == APDRefUri.APDRequestType.APObjectField)
                    {
                        short[] shSubIndexes = _convertArray(refUri.SubIndexes);
                        oRetValue = _retrieveItemFromAppObj(oAppObj, shNetItemIndex, shSubIndexes);
                    }
                    else
                        throw new Exception("ExpressSkinDataProvider_retrieveItem: object item type to manage");

                    break;
                default:
                    throw new Exception("ExpressSkinDataProvider_retrieveItem: item level to manage");

            }

            return oRetValue;
        }

        private IApplicationItem _retrieveItemFromAppObj(JALBERIO.Common.Objects.IAppObject oAppObj, short shIndex, object p)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        private JALBERIO.Common.Objects.IAppObject _retrieveAppObject(IDeviceApplications iDeviceApplications, short shDevIndex, short shObjIndex)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Returns the first permanent item whose Index equals index, or one of its fields when
        /// sub-indexes are given. A null profile, no match, or a category other than NetInfo and
        /// GOOSEInfo returns null, and GOOSEInfo throws.
        /// </summary>
        IApplicationItem _retrieveItemFromNetwork(INetworkProfile netProfile, eItemCategory varType, short index, short[] subIndexes)
        {
            if (netProfile != null)
            {
                if (varType == eItemCategory.NetInfo)
                {
                    foreach (INetworkItem oNetItem in netProfile.PermanentItems)
                    {
                        if (oNetItem.Index == index)
                        {
                            if (subIndexes == null)
                                return oNetItem;
                            else
                                return _retrieveField(oNetItem, subIndexes);
                        }
                    }
                }
                else if (varType == eItemCategory.GOOSEInfo)
                {
                    throw new Exception("ExpressSkinDataProvider_retrieveItemFromNetwork: type to manage");
                }
            }

            return null;
        }

        /// <summary>
        /// Counts positions while enumerating, so index 2 returns the third application's Profile;
        /// a negative or too-large index returns null.
        /// </summary>
        IProfile<IDeviceItem> _retrieveDeviceProfile(IEnumerable<IDeviceApplication> devApps, short index)
        {
            short shIndex = 0;
            foreach (IDeviceApplication oDevApp in devApps)
            {
                if (shIndex == index)
                    return oDevApp.Profile;

                ++shIndex;
            }

            return null;
        }

        IApplicationItem _retrieveItemFromDeviceProfile(IProfile<IDeviceItem> devProfile, short index, short[] subIndexes)
        {
            if (devProfile != null && devProfile.PermanentItems != null)
            {
                foreach (IDeviceItem oDevItem in devProfile.PermanentItems)
                {
                    if (oDevItem.Index == index)
                    {
                        // The first item with a matching Index must be of category NvProperty;
                        // otherwise the lookup throws instead of going on to later items.
                        if (oDevItem.ItemCategory != eItemCategory.NvProperty)
                            throw new Exception("ExpressSkinDataProvider_retrieveItemFromDeviceProfile: CP not explicit");

                        if (subIndexes == null)
                            return oDevItem;
                        else
                            return _retrieveField(oDevItem, subIndexes);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Copies each ushort sub-index into a short array of the same length. A value above 32767,
        /// such as 40000, makes Convert.ToInt16 throw OverflowException.
        /// </summary>
        private short[] _convertArray(ushort[] subIndexes)
        {
            short[] shSubIndexes = new short[subIndexes.GetLength(0)];
            for (int i = 0; i <= subIndexes.GetLength(0) - 1; ++i)
                shSubIndexes[i] = Convert.ToInt16(subIndexes[i]);

            return shSubIndexes;
        }

        /// <summary>
        /// Supports one or two levels of nesting: [3] returns field 3 of the item, and [3, 1]
        /// returns field 1 of field 3. An empty array or three or more levels throw, and each level
        /// casts to IStructItem, so a non-struct item throws InvalidCastException.
        /// </summary>
        private IApplicationItem _retrieveField(IApplicationItem item, short[] subIndexes)
        {
            if (subIndexes.GetLength(0) == 1)
                return (IApplicationItem)((IStructItem)item).Fields[subIndexes[0]];
            else if (subIndexes.GetLength(0) == 2)
            {
                IApplicationItem oItem = (IApplicationItem)((IStructItem)item).Fields[subIndexes[0]];
                return (IApplicationItem)((IStructItem)oItem).Fields[subIndexes[1]];
            }
            throw new Exception("ExpressSkinDataProvider_retrieveField: level to manage");
        }

        #endregion

        #region Public methods

        #region IDataProvider Members

        /// <summary>
        /// The item is resolved even when the reference has no ID, but then null is returned. With
        /// an ID, the first call creates and caches the wrapper, choosing StructItemSkinVariable
        /// when the item's type is IStructType. Later calls with that ID reuse the cached wrapper.
        /// </summary>
        public IItem RetrieveItem(string reference)
        {
            IApplicationItem oItem;
            ItemSkinVariable oSkinVar = null; 
            APDRefUri oRefUri = new APDRefUri(reference);
            oItem = _retrieveItem(oRefUri);
            if (oRefUri.ID != null)
            {
                oSkinVar = (ItemSkinVariable)_skinVars.Find(delegate(SkinVariable sv) { return sv.ID == oRefUri.ID; });
                if (oSkinVar == null)
                {
                    if (oItem.Type is IStructType)
                        oSkinVar = new StructItemSkinVariable(oRefUri.ID, oItem, _eUoMSet, oRefUri);
                    else
                        oSkinVar = new ItemSkinVariable(oRefUri.ID, oItem, _eUoMSet, oRefUri);
                    _skinVars.Add(oSkinVar);
                }

                // Applies the first temp variable with the same ID whose text differs from the
                // item's current value text. "Invalid" resets the item, and any other text is
                // parsed by Converter.GetValue against the item's type. Equal text is skipped, so
                // nothing is written.
                if (_tempSkinVars != null)
                {
                    foreach (TempSkinVariable oTempVar in _tempSkinVars)
                    {
                        if (oTempVar.ID == oRefUri.ID && oItem.Value.ToString() != oTempVar.Value)
                        {
                            if (oTempVar.Value == "Invalid")
                            {
                                oItem.ResetToInvalid();
                                break;
                            }

                            oItem.Value = Converter.GetValue(oItem.Type, oTempVar.Value);
                            break;
                        }
                    }
                }
            }

            return oSkinVar;
        }

        /// <summary>
        /// Always reads 0, and assignments have no effect.
        /// </summary>
        public int Timeout
        {
            get
            {
                return 0;
            }
            set
            {

            }
        }

        /// <summary>
        /// Setting a system updates every cached wrapper, so numeric values already handed out are
        /// read in the new system on their next access.
        /// </summary>
        public eMeasureSystem UnitsOfMeasure
        {
            get
            {
                return _eUoMSet;
            }
            set
            {
                _eUoMSet = value;

                foreach (SkinVariable skVar in _skinVars)
                    skVar.UnitOfMeasure = _eUoMSet;
            }
        }

        #endregion

        #endregion
    }

    /// <summary>
    /// Base for skin entries: a read-only ID used as the cache key, plus a unit system that can
    /// change.
    /// </summary>
    [Serializable]
    public abstract class SkinVariable
    {
        protected eMeasureSystem _eUoMSet;
        string _sID;
        public SkinVariable(string id, eMeasureSystem ms)
        {
            _sID = id;
            _eUoMSet = ms;
        }

        public string ID
        {
            get { return _sID; }
        }

        public eMeasureSystem UnitOfMeasure
        {
            get { return _eUoMSet; }
            set { _eUoMSet = value; }
        }
    }

    /// <summary>
    /// Forwards most IItem members to the wrapped application item. Its value text is captured at
    /// construction so that IsChanged can compare against it later.
    /// </summary>
    [Serializable]
    public class ItemSkinVariable : SkinVariable, IItem, IOverridableItem
    {
        protected IApplicationItem _item;
        string _val;
        APDRefUri _RefUri;

        public ItemSkinVariable(string id, IApplicationItem item, eMeasureSystem UoM, APDRefUri uri)
            : base(id, UoM)
        {
            _item = item;
            _val = item.Value.ToString();
            _eUoMSet = UoM;
            _RefUri = uri;
        }

        /// <summary>
        /// Compares text forms only, so two values whose ToString results match count as unchanged.
        /// </summary>
        public bool IsChanged
        {
            get
            {
                return _item.Value.ToString() != _val;
            }
        }

        /// <summary>
        /// Sets System to Internal on a numeric value before returning it, whereas Value sets the
        /// wrapper's own unit system.
        /// </summary>
        public IValue OriginalValue
        {
            get
            {
                if (_item.Value is INumericValue)
                    ((INumericValue)_item.Value).System = eMeasureSystem.Internal;

                return _item.Value;
            }
        }

        #region IItem Members

        public event ValueChangedHandler ValueChanged;

        public bool EditableName
        {
            get { return _item.EditableName; }
        }

        public bool FixedType
        {
            get { return _item.FixedType; }
        }

        public string Name
        {
            get
            {
                return _item.Name;
            }
            set
            {
                _item.Name = value;
            }
        }

        public string Key
        {
            get
            {
                return _item.Key;
            }
            set
            {
                _item.Key = value;
            }
        }

        public JALBERIO.Common.Types.IType Type
        {
            get
            {
                return _item.Type;
            }
            set
            {
                _item.Type = value;
            }
        }

        /// <summary>
        /// Numeric values are tagged with the wrapper's unit system on both read and write, so
        /// callers see and supply numbers in that system.
        /// </summary>
        public JALBERIO.Common.Types.IValue Value
        {
            get
            {
                if (_item.Value is INumericValue)
                    ((INumericValue)_item.Value).System = _eUoMSet;

                IValue oVal = _item.Value;

                return oVal;
            }
            set
            {
                if (value is INumericValue)
                    ((INumericValue)value).System = _eUoMSet;

                IValue oVal = value;

                _item.Value = oVal;
                // ValueChanged fires only for writes made through this wrapper, passing the value
                // that was assigned.
                if (ValueChanged != null)
                    ValueChanged(this, oVal);
            }
        }

        public bool ReadOnly
        {
            get
            {
                return _item.ReadOnly;
            }
            set
            {
                _item.ReadOnly = value;
            }
        }

        public void ResetToDefault()
        {
            _item.ResetToDefault();
        }

        public void ResetToInvalid()
        {
            _item.ResetToInvalid();
        }
        #endregion

        #region IOverridableItem Members

        /// <summary>
        /// Casts the wrapped item to IOverridableItem on each access, so an item that doesn't
        /// implement it throws InvalidCastException.
        /// </summary>
        public IType TypeOverride
        {
            get
            {
                return ((IOverridableItem)_item).TypeOverride;
            }
            set
            {
                ((IOverridableItem)_item).TypeOverride = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Created by RetrieveItem for items whose type is IStructType, and adds struct access by
    /// casting the wrapped item to IStructItem.
    /// </summary>
    [Serializable]
    public class StructItemSkinVariable : ItemSkinVariable, IStructItem
    {
        public StructItemSkinVariable(string id, IApplicationItem item, eMeasureSystem UoM, APDRefUri uri)
            : base(id, item, UoM, uri)
        {
        }
        #region IStructItem Members

        public IFieldItems Fields
        {
            get
            {
                return ((IStructItem)_item).Fields;
            }
        }

        public IItem RetrieveRoot()
        {
            return ((IStructItem)_item).RetrieveRoot();
        }

        #endregion
    }

    /// <summary>
    /// Holds a value as text under an ID, and its unit system is always Internal. RetrieveItem
    /// writes this text to the item with the same ID, treating "Invalid" as a reset.
    /// </summary>
    [Serializable]
    public class TempSkinVariable : SkinVariable
    {
        string _sValue;
        public TempSkinVariable(string id, string value)
            : base(id, eMeasureSystem.Internal)
        {
            _sValue = value;
        }

        public string Value
        {
            get
            {
                return _sValue;
            }
        }
    }

}
