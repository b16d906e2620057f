/*
 * Abstract base for every application object placed on a canvas. It holds the object's identity
 * data (name, software ID, category, description, key), its firmware dimensions and icon, and an
 * ObjectProfile that owns its inputs, outputs and attributes, plus canvas data such as location,
 * container and indices. ObjectFactory builds the object first and then calls AttachProfile, so
 * each item points back to it. Setting Key afterwards rewrites every item key through
 * ResetAllInnerKeys; a key set while no profile is attached reaches no items. Inputs, Outputs and
 * Attributes return null without a profile, while the explicit IApplicationElement views turn that
 * null into an empty list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO;
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Drawing;
using JALBERIO.FX.Objects.Items;

namespace JALBERIO.FX.Objects
{
    /// <summary>
    /// Serializable because Clone copies objects through BinaryFormatter; fields marked
    /// NonSerialized, the icon and the container, are not carried by that copy.
    /// </summary>
    [Serializable]
    public abstract class AppObject : ICloneable, IAppObjectExt, IApplicationElement, JALBERIO.Common.Drawing.ICanvasElement, JALBERIO.Common.ICollectableElement
    {
        #region Private fields        
        // Variable specifying a reference to the object's profile
        // (list of all fields, ...)
        protected ObjectProfile moObjProfile;
        // Variable specifying the name of the category
        // the object is belonging too       
        private string msCategory = null;
        // Memorize the SW ID of the object
        private string msSwID = null;
        // Variable specifying the execution order of the object
        private short mshExecOrder = 0;
        // Memorize the firmware dimensions of the object
        private IFwDimension moFwDimension = null;
        // Memorize the name of the object
        private string msName = null;
        // Memorize the user name of the object
        private string msUserName = null;
        // Memorize the description of the object
        private string msDescription = null;
        // Variable specifying the icon of the object
        [NonSerialized]
        private System.Drawing.Icon moIcon = null;
        // Variable specifying the key of the object.
        private string msKey = null;
        #endregion
        
        #region Constructor/Destructor
        /// <summary>
        /// Passes empty strings for name and description, leaving SwID, category, icon and firmware
        /// dimension null.
        /// </summary>
        public AppObject() : this("", "", null)
        {
        }
        public AppObject(string name, string description)
            : this(name, description, null)
        {
        }
        public AppObject(string name, string description, string swID)
            : this(name, description, swID, null)
        {
        }
        public AppObject(string name, string description, string swID, string category)
            : this(name, description, swID, category, null)
        {
        }

        public AppObject(string Name,
                         string Description,
                         string SwID,
                         string Category,
                         Icon   ObjIcon) : this(Name, Description, SwID, Category,ObjIcon,null)
        {

        }

        /// <summary>
        /// Every other constructor chains here. Key, user name and profile stay null until set
        /// later, the location starts at (0,0) and the object type at NotSet.
        /// </summary>
        public AppObject(string      Name,
                         string      Description,
                         string      SwID,
                         string      Category,
                         System.Drawing.Icon    ObjIcon,
                         IFwDimension oFwDimension)
        {
            msName = Name;
            msDescription = Description;
            moIcon = ObjIcon;
            msSwID = SwID;
            msCategory = Category;
            moFwDimension = oFwDimension;
            m_Location = new GraphicPoint(0, 0);
            AppObjectType = eAppObjectType.NotSet;
        }
        #endregion

        #region Properties not contained on the interfaces
        /// <summary>
        /// The icon is not serialized: Clone copies this reference explicitly, but an object read
        /// back from any other binary stream has no icon.
        /// </summary>
        public Icon ObjIcon
        {
            get { return moIcon; }
        }
        #endregion

        #region ICloneable Members
        /// <summary>
        /// Makes a deep copy by writing the whole object graph to memory and reading it back with a
        /// Clone streaming context. The profile and its items are therefore duplicated rather than
        /// shared with the original.
        /// </summary>
        public object Clone()
        {
            MemoryStream memStream = new MemoryStream();
            BinaryFormatter oBinaryFormatter = new BinaryFormatter(null,
               new StreamingContext(StreamingContextStates.Clone));
            oBinaryFormatter.Serialize(memStream, this);
            // The stream must be rewound after Serialize; otherwise Deserialize would start
            // reading at the end of the written data.
            memStream.Seek(0, SeekOrigin.Begin);
            AppObject oClonedObj = (AppObject)oBinaryFormatter.Deserialize(memStream);
            oClonedObj.moIcon = moIcon;
            return oClonedObj;
        }
        #endregion

        #region Profile Handling
        /// <summary>
        /// Stores the profile and points every input, output and attribute at this object as its
        /// container. A null item list is skipped; items of the VB object builder get their
        /// container from it.
        /// </summary>
        public void AttachProfile(ObjectProfile ObjProfile)
        {
            // The profile must not be null, because its item lists are read right after it is
            // stored.
            moObjProfile = ObjProfile;
            // Set the container of all inputs
            if (ObjProfile.Inputs != null)
            {
                // OfType skips any item that is not an ObjectItem, so such an item keeps whatever
                // container it had before.
                foreach (ObjectItem inp in ObjProfile.Inputs.OfType<ObjectItem>())
                {
                    inp.SetContainerObject(this);
                }
            }
            // Set the container of all outputs
            if (ObjProfile.Outputs != null)
            {
                foreach (ObjectItem outp in ObjProfile.Outputs.OfType<ObjectItem>())
                {
                    outp.SetContainerObject(this);
                }
            }
            // Set the container of all attributes
            if (ObjProfile.Attributes != null)
            {
                foreach (ObjectItem att in ObjProfile.Attributes.OfType<ObjectItem>())
                {
                    att.SetContainerObject(this);
                }
            }
        }
        /// <summary>
        /// Reverses AttachProfile by clearing the Parent of every input, output and attribute and
        /// then dropping the profile. Afterwards Inputs, Outputs and Attributes return null. A
        /// profile must be attached when this is called.
        /// </summary>
        public void RemoveProfile()
        {
            if (moObjProfile.Inputs != null)
            {
                foreach (IApplicationItem appitem in moObjProfile.Inputs)
                {
                    appitem.Parent = null;
                }
            }
            if (moObjProfile.Outputs != null)
            {
                foreach (IApplicationItem appitem in moObjProfile.Outputs)
                {
                    appitem.Parent = null;
                }
            }
            if (moObjProfile.Attributes != null)
            {
                foreach (IApplicationItem appitem in moObjProfile.Attributes)
                {
                    appitem.Parent = null;
                }
            }
            moObjProfile = null;
        }
        #endregion

        /// <summary>
        /// Resets all Keys of attribute, input and output items
        /// 
        /// This method is very important because it ensures, that all inputs outputs and attributes 
        /// have compatible keys after an object key change.
        /// </summary>
        public virtual void ResetAllInnerKeys()
        {
            // Example: with object key "K", an input named "In1" gets "K\RIN\In1", an output
            // "K\ROU\In1" and an attribute "K\ATT\In1". ObjectFactory.SetObjectItemKeys builds
            // input and output keys the same way, so the two must stay in step.
            string sKey = Key;
            const string sInKeySection = "\\RIN\\";
            const string sOutKeySection = "\\ROU\\";
            const string sAttKeySection = "\\ATT\\";

            // Reads the virtual Inputs, Outputs and Attributes, so an override in a subclass
            // decides which items are renamed.
            if (Inputs != null)
            {
                foreach (IObjectItem oItem in Inputs)
                {
                    oItem.Key = sKey + sInKeySection + oItem.Name;
                }
            }

            if (Outputs != null)
            {
                foreach (IObjectItem oItem in Outputs)
                {
                    oItem.Key = sKey + sOutKeySection + oItem.Name;
                }
            }

            if (Attributes != null)
            {
                foreach (IObjectItem oItem in Attributes)
                {
                    oItem.Key = sKey + sAttKeySection + oItem.Name;
                }
            }
        }
        public ObjectProfile Profile
        {
            get
            {
                return moObjProfile;
            }
        }

        #region IAppObject Members
        public IFwDimension FwDimension
        {
            get { return moFwDimension; }
        }

        public string SwID
        {
            get { return msSwID; }
        }

        public string Description
        {
            get { return msDescription; }
            set { msDescription = value; }
        }
        public string Key
        {
            get { return msKey; }
            set
            {
                // Only a changed value triggers renaming all item keys; assigning the same key
                // again does nothing.
                if (msKey != value)
                {
                    msKey = value;
                    ResetAllInnerKeys();
                }
            }
        }
        /// <summary>
        /// Name, SwID and Category can be set only through the constructor.
        /// </summary>
        public string Name
        {
            get { return msName; }
        }

        public string UserName
        {
            get { return msUserName; }
            set { msUserName = value; }
        }

        /// <summary>
        /// Null when no profile is attached, so callers such as ResetAllInnerKeys and
        /// CalculateCDBSize check for null before looping.
        /// </summary>
        public virtual JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IInput> Inputs
        {
            get
            {
                if (moObjProfile != null)
                {
                    return moObjProfile.Inputs;
                }
                else
                {
                    return null;
                }
            }
        }

        public virtual JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOutput> Outputs
        {
            get
            {
                if (moObjProfile != null)
                {
                    return moObjProfile.Outputs;
                }
                else
                {
                    return null;
                }
            }
        }

        public virtual JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAttribute> Attributes
        {
            get
            {
                if (moObjProfile != null)
                {
                    return moObjProfile.Attributes;
                }
                else
                {
                    return null;
                }
            }
        }

        public string Category
        {
            get { return msCategory; }
        }

        public short ExecOrder
        {
            get { return mshExecOrder; }
            set { mshExecOrder = value; }
        }

        #endregion

        #region IAppObject Interface

        public abstract bool MandatoryConnected();

        /// <summary>
        /// Ascending sort key used by AppObjects.GetOrderdList; it is stored separately from
        /// ExecOrder.
        /// </summary>
        public int ExecOrderWeight
        {
            get
            {
                    return m_nExecOrderWeight;
            }
            set
            {
                m_nExecOrderWeight = value;                
            }
        }

        /// <summary>
        /// Retypes every type-dependent item to oType. Type-dependent inputs get a compatible list
        /// holding only that type's numeric ID as text, replacing any earlier list. Type-dependent
        /// outputs take the type itself. Attributes implementing IUnitDependentAttribute take the
        /// type and a fresh value.
        /// </summary>
        public void ResetUnitDependentItems(JALBERIO.Common.Types.IType oType)
        {
            //reset the compatible list for the unit dependent inputs
            if (Inputs != null)
            {
                foreach (IInput oInput in Inputs)
                {
                    if (oInput.IsTypeDependent)
                    {
                        (oInput as ITarget).CompatibleList
                            = new JALBERIO.FX.Common.TypeInfoList(oType.NumericID.ToString());
                    }
                }
            }

            //reset the actual type for the unit dependent outputs
            if (Outputs != null)
            {
                foreach (IOutput oOutput in Outputs)
                {
                    if (oOutput.IsTypeDependent)
                    {
                        oOutput.Type = oType;
                    }
                }
            }

            //reset the actual type for the unit dependent attributes
            if (Attributes != null)
            {
                foreach (FX.Objects.Items.Attribute oAttr in Attributes)
                {
                    IUnitDependentAttribute oUnitDepAtt = (oAttr as IUnitDependentAttribute);
                    if (oUnitDepAtt != null)
                    {
                        oUnitDepAtt.Type = oType;

                        //reset the value to the corresponding default
                        IUnitDependentValues oUnitDepVal
                            = oUnitDepAtt.GetUnitDependentValues(oType.NumericID);
                        // Prefers the default stored for this type's numeric ID, converted by
                        // CreateValue; when no such entry exists, the type's own default is used.
                        if (oUnitDepVal != null)
                        {
                            oUnitDepAtt.Value = oType.CreateValue(oUnitDepVal.DefaultValue);
                        }
                        else
                        {
                            oUnitDepAtt.Value = oType.GetDefault();
                        }

                    }
                }

            }
        }

        #endregion IAppObject Interface
        #region IAppObject Members


        public int PositionIndex
        {
            get
            {
                return m_PositionIndex;
            }
            set
            {
                m_PositionIndex = value;
            }
        }
        public int ContainerIndex
        {
            get
            {
                return m_ContainerIndex;
            }
            set
            {
                m_ContainerIndex = value;
            }
        }
        /// <summary>
        /// Backed by a protected field, so subclasses can also set it directly; the constructor
        /// starts it at NotSet.
        /// </summary>
        public eAppObjectType AppObjectType
        {
            get
            {
                return m_AppObjectType;
            }
            set
            {
                m_AppObjectType = value;
            }
        }

        #endregion

        #region - Variables/Properties -
        // Variables-Declarations

        // Position index
        private int m_PositionIndex;
        // Container index
        private int m_ContainerIndex;
        // Execution order weight
        private int m_nExecOrderWeight = 0;
        protected eAppObjectType m_AppObjectType;
        #endregion - Variables/Properties -

        #region IAppObject Members

        public abstract string Export();

        #endregion


        #region IApplicationElement Members

        /// <summary>
        /// Never returns null: when Attributes is null an empty list is returned, otherwise the
        /// items are wrapped in a new ReadOnlyList of IApplicationItem. Inputs and Outputs below
        /// work the same way.
        /// </summary>
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> JALBERIO.Common.Macro.IApplicationElement.Attributes
        {
            get 
            {
                IEnumerable<IAttribute> lstAttributes = this.Attributes;
                if (lstAttributes != null)
                {
                    return new ReadOnlyList<IApplicationItem>(lstAttributes);
                }
                else
                {
                    return new ReadOnlyList<IApplicationItem>();
                }
            }
        }

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> JALBERIO.Common.Macro.IApplicationElement.Inputs
        {
            get 
            {
                IEnumerable<IInput> lstInputs = this.Inputs;
                if (lstInputs != null)
                {
                    return new ReadOnlyList<IApplicationItem>(lstInputs);
                }
                else
                {
                    return new ReadOnlyList<IApplicationItem>();
                }
            }
        }

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationItem> JALBERIO.Common.Macro.IApplicationElement.Outputs
        {
            get 
            {
                IEnumerable<IOutput> lstOutputs = this.Outputs;
                if (lstOutputs != null)
                {
                    return new ReadOnlyList<IApplicationItem>(lstOutputs);
                }
                else
                {
                    return new ReadOnlyList<IApplicationItem>();
                }
            }
        }

        #endregion

        #region IAppObject Members


        /// <summary>
        /// Null when the object sits in no container or when its container is not an IMacroObject.
        /// </summary>
        public IMacroObject MacroContainer
        {
            get 
            {
                return m_Container as IMacroObject;
            }
        }

        #endregion

        #region ICanvasElement Members

        /// <summary>
        /// Excluded from serialization, so a copy made by Clone does not carry this container link.
        /// </summary>
        [NonSerialized]
        private IContainerElement m_Container;
        public IContainerElement Container
        {
            get
            {
                return m_Container;
            }
            set
            {
                m_Container = value;
            }
        }

        private GraphicPoint m_Location;
        public GraphicPoint Location
        {
            get
            {
                return m_Location;
            }
            set
            {
                m_Location = value;
            }
        }
        #endregion

        /// <summary>
        /// Container level, group and maximum instances change only through the internal setters
        /// below, so code outside this assembly can read them but not change them.
        /// </summary>
        private int m_ContainerLevel = 0;
        private string m_Group;
        private int m_MaxInstances;

        #region IAppObjectExt Members

        /// <summary>
        /// The same container as MacroContainer, viewed as IMacroObjectExt; null if it does not
        /// implement that interface.
        /// </summary>
        public IMacroObjectExt MacroContainerExt
        {
            get { return m_Container as IMacroObjectExt; }
        }

        /// <summary>
        /// Starts at 0 and changes only through SetContainerlevel.
        /// </summary>
        public int ContainerLevel
        {
            get { return m_ContainerLevel; }
        }

        internal void SetGroup(string value)
        {
            m_Group = value;
        }
        
        public string Group
        {
            get { return m_Group; }
        }

        internal void SetMaxInstances(int value)
        {
            m_MaxInstances = value;
        }

        public int MaxInstances
        {
            get { return m_MaxInstances; }
        }
        #endregion


        internal void SetContainerlevel(int value)
        {
            m_ContainerLevel = value;
        }
    }
}
