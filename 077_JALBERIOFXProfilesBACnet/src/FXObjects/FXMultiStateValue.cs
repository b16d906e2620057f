/*
 * Wraps a BACnet multi-state value template for the FX mapping layer and keeps its states matched
 * to the FX item mapped to its present value. Init copies each template property onto this
 * instance and wraps every visible or to-be-compiled one: present value and state text get
 * dedicated wrappers, the rest a generic one. It hands the list to an IFXBACnetObjImp instance
 * that answers all IFXBACnetObject members. UpdateProperties finds the present-value item (through
 * its related item when it is an event), rebuilds the state text from that item's enum type when
 * needed, then sets number of states and relinquish default.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

using JALBERIO.BACnet.Core;
using BACnetProperty = JALBERIO.BACnet.Core.BACnetProperty;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using System.Reflection;
using Types = JALBERIO.Common.Types;


namespace JALBERIO.FX.Profiles.BACnet.FXObjects
{

    /// <summary>
    /// BACnetMultiStateValue class
    /// </summary>
    [Serializable]
    public class FXMultiStateValue : MultiStateValue, IFXBACnetObject
    {
        #region Private memners
        /// <summary>
        /// Target of every IFXBACnetObject call; it is set only at the end of a successful Init.
        /// </summary>
        private IFXBACnetObject _objImp;
        #endregion

        #region BACnet System extension : prefix related to an EE MSV representation
        internal const string MSV_RELATED_TO_EE_PREFIX = "EE_";
        #endregion

        #region BACnet System extension : prefix related to an Schedule CLContainer
        internal const string OBJ_RELATED_TO_SCH_PREFIX = "SCH_";
        #endregion

        #region Public members

        // Generic mapping support members
        internal FXBACnetProperty _fxBacProp;
        /// <summary>
        /// These fields back the PresentValue and StateText properties, which Init uses to read
        /// each new wrapper back by name.
        /// </summary>
        internal FXBACnetProperty _presentValue;
        internal FXBACnetProperty _stateText;

        #endregion

        #region Public methods

        /// <summary>
        /// BACnetMultiStateValue constructor
        /// </summary>
        public FXMultiStateValue()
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
                // A template property that is null or not a BACnetProperty throws, and the catch
                // turns that into a false result.
                PropertyInfo[] props = template.GetType().GetProperties();

                foreach (PropertyInfo propInfo in props)
                {
                    propInfo.SetValue(this, propInfo.GetValue(template, null), null);

                    BACnetProperty bacProp = (BACnetProperty)propInfo.GetValue(template, null);
                    if (bacProp.DesignQualifiers.IsVisible ||
                        bacProp.CompileQualifiers.ToBeCompiled)
                    {
                        PropertyInfo fxBacProp = null;

                        switch (bacProp.BACnetPropertyIdentifier)
                        {
                            case (int)eBACnetPropertyIdentifier.PresentValue:
                                _presentValue = new SwPresentValue(bacProp);
                                // The name passed to GetProperty must match a public
                                // FXBACnetProperty property. Otherwise the lookup returns null,
                                // GetValue below throws and Init returns false.
                                fxBacProp = this.GetType().GetProperty("PresentValue", typeof(FXBACnetProperty));
                                break;
                            case (int)eBACnetPropertyIdentifier.StateText:
                                _stateText = new StateText(bacProp);
                                fxBacProp = this.GetType().GetProperty("StateText", typeof(FXBACnetProperty));
                                break;

                            default:
                                // Overwritten for each generic property, so only the last one
                                // survives here; lstProp holds all of them.
                                _fxBacProp = new FXBACnetProperty(bacProp);
                                fxBacProp = this.GetType().GetProperty("FxBacProp", typeof(FXBACnetProperty));
                                break;
                        }

                        FXBACnetProperty curFXBacProp = (FXBACnetProperty)fxBacProp.GetValue(this, null);
                        lstProp.Add(curFXBacProp);
                        curFXBacProp.SetParent(this);
                    }
                }

                // Not reached if any step above threw, which leaves _objImp unset.
                _objImp = new IFXBACnetObjImp(this, lstProp);
            }
            catch (Exception)
            {
                ret = false;
            }

            return (ret);
        }

        #region Generic mapping support properties

        [XmlIgnore]
        public FXBACnetProperty PresentValue
        {
            get { return (_presentValue); }
            set { _presentValue = value; }
        }

        [XmlIgnore]
        public FXBACnetProperty StateText
        {
            get { return (_stateText); }
            set { _stateText = value; }
        }
        
        [XmlIgnore]
        public FXBACnetProperty FxBacProp
        {
            get { return (_fxBacProp); }
            set { _fxBacProp = value; }
        }

        #endregion

        #endregion

        /// <summary>
        /// Checks if the object type has already been overriden with another status type than the original one
        /// </summary>
        /// <param name="bacStates"></param>
        /// <param name="fxStates"></param>
        /// <returns></returns>
        private bool _checkOverriddenState(List<Types.IState> bacStates, Types.IStates fxStates)
        {
            // Returns true only when both lists have the same count and every value in bacStates
            // also appears among the values of fxStates. For example, {0,1,2} against {2,0,1}
            // gives true, {0,1} against {0,3} gives false, and lists of different length give
            // false.
            bool isOverriden = false;

            // Two empty lists pass the count check but skip the loop, so the result stays false.
            if (bacStates.Count == fxStates.Count)
            {
                foreach (Types.IState bacState in bacStates)
                {
                    // Reset for each state so that a match found for an earlier state cannot carry
                    // over.
                    isOverriden = false;
                    int bacStateValue = bacState.Value;
                    
                    foreach (Types.IState fxState in fxStates)
                    {
                        if (bacStateValue == fxState.Value)
                        {
                            isOverriden = true;
                            break;
                        }
                    }

                    // The first value with no match ends the scan with false.
                    if (isOverriden == false)
                    {
                        // If this state is not present within the previous states, it's over
                         isOverriden = false;
                         break;
                    }
                }
            }

            return (isOverriden);
        }

        #region IFXBACnetObject implementation

        /// <summary>
        /// The explicit interface members below forward to _objImp unchanged.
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
            // Present value must be an item property and state text a states property. The casts
            // rely on the wrappers Init created for those identifiers.
            FXBACnetProperty propPV = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
            IFXBACnetItemProperty itmPropPV = (IFXBACnetItemProperty)propPV;

            IFXBACnetStatesProperty propStatesPv = (IFXBACnetStatesProperty)((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.StateText);

            IFXBACnetNetworkItem item = null;

            if (itmPropPV.Item != null)
            {
                // An event item is not used directly. Its RelatedItem, treated as a network item,
                // supplies the type and the default value.
                if (itmPropPV.Item is IFXBACnetEvent)
                {
                    item = (IFXBACnetNetworkItem)((IFXBACnetEvent)itmPropPV.Item).RelatedItem;
                }
                else
                {
                    item = (IFXBACnetNetworkItem)itmPropPV.Item;
                }

                string oldType = item.Type.ID;
                // The state text property's own value holds the ID of the type its states were
                // last built from; the rebuild below writes it at the end.
                string curType = ((FXBACnetProperty)propStatesPv).Value.Value;

                bool isOverriden = item.IsTypeOverride;

                // Rebuilds when the item's type ID differs from the stored one, or when the item
                // overrides its type and _checkOverriddenState does not find the current states
                // matching the type's states. The second check runs only for overriding items.
                if (oldType != curType ||
                    (isOverriden == true && _checkOverriddenState(propStatesPv.States, ((Types.IEnumType)item.Type).States) == false)) // MSV States have already been overriden ?
                {
                    // States are cleared and re-added from the enum type in its order, so no entry
                    // from the old type remains.
                    propStatesPv.States.Clear();

                    JALBERIO.Common.Types.IStates states = ((Types.IEnumType)item.Type).States;
                    string name;
                    foreach (JALBERIO.Common.Types.IState state in states)
                    {
                        name = state.Name;
                        // Names longer than 20 characters are cut to their first 20; a
                        // 25-character name, for example, loses its last five.
                        if(state.Name.Length > 20)
                        {
                            name = state.Name.Substring(0, 20);
                        }
                        ((FXBACnetStatesProperty)propStatesPv).AddState(Types.TypeBuilder.GetInstance().BuildState(name, (byte)state.Value));
                    }

                    ((FXBACnetProperty)propStatesPv).Value.Value = item.Type.ID;
                }
            }

            // NumberOfStates is set whether or not an item is mapped.
            FXBACnetProperty propNumberOfStates = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.NumberOfStates);
            propNumberOfStates.Value.Value = "-1";

            // Up to 255 states, the count is written as text, so 4 states give "4". A null list or
            // more than 255 states gives "0".
            if(propStatesPv.States != null && propStatesPv.States.Count <= 255)
            {
                propNumberOfStates.Value.Value = propStatesPv.States.Count.ToString();
            }
            else
            {
                propNumberOfStates.Value.Value = ((byte)0).ToString();
            }
            
            FXBACnetProperty propRelDefaultValue = ((IFXBACnetObject)this).GetPropertyById(eBACnetPropertyIdentifier.RelinquishDefault);

            // This is the same condition as the rebuild block, so item is set here.
            // RelinquishDefault takes the item's default value and is left alone when nothing is
            // mapped.
            if(itmPropPV.Item != null)
            {
                propRelDefaultValue.Value.Value = item.DefaultValue;
            }
        }
        #endregion
    }
}
