/*
 * Abstract base for connectable application items that carry a name, a user name, a canvas
 * location, position and export indices, and links to one upstream source and many downstream
 * targets. Derived classes supply the category, direction and permanence. The direction decides
 * which side counts as internal or external, and whether a terminal lookup walks upstream through
 * sources or downstream through targets. Struct-typed items hold nested fields: keys and export
 * indices are pushed down to them recursively, and connection state is read up from them. Type
 * compatibility comes from intersecting the lists reported by downstream targets, and a missing
 * type is borrowed from the nearest upstream source that reports one.
 */
using System;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Common
{
    /// <summary>
    /// Marked serializable, so the fields below, including the source and target links, are part of
    /// the serialized state.
    /// </summary>
    [Serializable]
    public abstract class BaseItem : StructItem, IConnectionItem, IApplicationItem, IStructFieldItem, ICanvasElement, JALBERIO.Common.ICollectableElement
    {
        /// <summary>
        /// Display name; it equals the item's name unless a constructor receives a separate user
        /// name.
        /// </summary>
        private string m_UserName;
        private bool m_IsFieldItem;
        /// <summary>
        /// Types the item may switch to; this class only stores and returns the list and never
        /// fills it.
        /// </summary>
        private ITypeInfoList m_AvailableTypes;
        /// <summary>
        /// Downstream links; the field stays null until Targets is first read, so code here that
        /// reads it directly checks for null.
        /// </summary>
        protected ITargets m_Targets;
        /// <summary>
        /// The single upstream link; null means nothing feeds this item.
        /// </summary>
        protected ISource m_Source;
        /// <summary>
        /// Starts at (0, 0) from the constructor.
        /// </summary>
        private GraphicPoint m_Location;
        private int m_PositionIndex;
        private int m_ContainerIndex;
        /// <summary>
        /// Starts at -1; the ExportIndex setter copies any new value into every nested field.
        /// </summary>
        protected short m_ExportIndex = -1;

        public abstract eItemCategory ItemCategory
        {
            get;
        }

        /// <summary>
        /// Input or Output decides which of source and targets counts as internal or external, and
        /// which way ApplicationProfileTerminalItem searches; any other value makes those checks
        /// give false and the search give null.
        /// </summary>
        public abstract eDirection Direction
        {
            get;
        }

        public abstract bool IsPermanent
        {
            get;
        }

        /// <summary>
        /// Every constructor ends in the three-argument one: an omitted user name copies the name
        /// and an omitted type is null.
        /// </summary>
        public BaseItem()
            : this(null)
        {
        }

        public BaseItem(string name)
            : this(name, name, null)
        {
        }

        public BaseItem(string name, IType varType)
            : this(name, name, varType)
        {
        }

        public BaseItem(string name, string userName)
            : this(name, userName, null)
        {
        }

        public BaseItem(string name, string userName, IType varType)
            : base(varType, name)
        {
            m_UserName = userName;
            m_Location = new GraphicPoint(0, 0);
        }

        /// <summary>
        /// Linear search over the direct fields only, so nested fields are not searched; it returns
        /// the first field whose name matches exactly, or null when there are no fields or no
        /// match.
        /// </summary>
        public BaseItem GetItemByName(string name)
        {
            BaseItem oResult = null;
            if ((this.Fields != null) && (Fields.Count > 0))
            {
                foreach (BaseItem field in this.Fields)
                {
                    if(field.Name == name)
                    {
                        oResult = field;
                        break;
                    }
                }
            }
            return oResult;
        }
        /// <summary>
        /// Gives each field the key baseKey + "." + its name, and so on down its own fields.
        /// </summary>
        protected void ptSetInnerKeys(string baseKey, IFieldItems fields)
        {
            foreach (IStructFieldItem field in fields)
            {
                // Example: base key "A" with field "x" holding subfield "y" gives "A.x" and then
                // "A.x.y", since each new key becomes the base for the next level down.
                field.Key = baseKey + "." + field.Name;
                if (field.Fields != null)
                {
                    ptSetInnerKeys(field.Key, field.Fields);
                }
            }
        }
        /// <summary>
        /// Writes the same export index to fields at every depth; recursion stops at fields whose
        /// field list is null or empty.
        /// </summary>
        private void pSetFieldsExportIndex(short value, IFieldItems fields)
        {
            foreach(IFieldItem field in fields)
            {
                ((IApplicationItem)field).ExportIndex = value;
                if(((IStructItem)field).Fields != null)
                {
                    if (((IStructItem)field).Fields.Count > 0)
                    {
                        pSetFieldsExportIndex(value, ((IStructItem)field).Fields);
                    }
                }
            }
        }
        /// <summary>
        /// Depth-first search over the targets for the first item of the application's network
        /// profile, looking through intermediate sources. Returns null when none is found.
        /// </summary>
        private IApplicationItem pNavigateTargets(ISource src)
        {
            IApplicationItem oApplicationItem = null;
            foreach (IApplicationItem oTarget in src.Targets)
            {
                if (oTarget is INetworkItem)
                {
                    oApplicationItem = oTarget;
                    break;
                }
                if (oTarget is ISource)
                {
                    oApplicationItem = pNavigateTargets((ISource)oTarget);
                    if (oApplicationItem != null)
                    {
                        break;
                    }
                }
            }
            return oApplicationItem;
        }
        /// <summary>
        /// Walks upstream one source at a time, continuing only while the source is itself a
        /// target. It returns the first network-profile item it meets, or null when the chain ends
        /// or reaches a source that is neither.
        /// </summary>
        private IApplicationItem pNavigateSources(ITarget trg)
        {
            IApplicationItem oApplicationItem = null;
            if (trg.Source != null)
            {
                IApplicationItem oAppItem = (IApplicationItem)trg.Source;
                if (oAppItem is INetworkItem)
                {
                    return oAppItem;
                }
                else if(oAppItem is ITarget)
                {
                    return pNavigateSources((ITarget)oAppItem);
                }
            }
            return oApplicationItem;
        }

        /// <summary>
        /// An item counts as connected if it has at least one target or has a source. Example: an
        /// empty target list with no source gives false, the same as a null list.
        /// </summary>
        private bool pIsConnected(ITargets targets, ISource source)
        {
            bool bConn;

            if (targets != null)
            {
                bConn = (targets.Count > 0) || (source != null);
            }
            else
            {
                bConn = (source != null);
            }
            return bConn;
        }
        /// <summary>
        /// Follows source links upstream until a source reports a ConnectedType and returns that
        /// type, or null when the chain runs out of sources.
        /// </summary>
        private IType pNavigateSourceType(ITarget oTarget)
        {
            ISource oOuputSource;
            IType oResult = null;

            oOuputSource = oTarget.Source;
            while((oOuputSource != null) && (((IConnectionItem)oOuputSource).ConnectedType == null))
            {
                ITarget oTrg = oOuputSource as ITarget;
                oOuputSource = oTrg.Source;
            }
            if (oOuputSource != null)
            {
                oResult = ((IConnectionItem)oOuputSource).ConnectedType;
            }

            return oResult;
        }
        #region ISystemItem Members

        /// <summary>
        /// Always false for these items.
        /// </summary>
        public bool IsContinuation
        {
            get { return false; }
        }

        /// <summary>
        /// For an input the internal side is its targets, and for an output it is its source; with
        /// any other direction the result is false. The field is read directly, so the check does
        /// not create the target list.
        /// </summary>
        public bool InternalConnected
        {
            get
            {
                bool bConn = false;
                if (this.Direction == eDirection.Input)
                {
                    if (m_Targets != null)
                    {
                        bConn = m_Targets.Count > 0;
                    }
                }
                else if (this.Direction == eDirection.Output)
                {
                    bConn = (m_Source != null);
                }
                return bConn;
            }
        }

        /// <summary>
        /// Mirror of InternalConnected: an input's external side is its source, and an output's is
        /// its targets.
        /// </summary>
        public bool ExternalConnected
        {
            get
            {
                bool bConn = false;
                if (this.Direction == eDirection.Input)
                {
                    bConn = (m_Source != null);
                }
                else if (this.Direction == eDirection.Output)
                {
                    if (m_Targets != null)
                    {
                        bConn = m_Targets.Count > 0;
                    }
                }
                return bConn;
            }
        }

        #endregion

        #region IConnectionItem Members

        /// <summary>
        /// Right items look downstream through their targets and Left items look upstream through
        /// their source, each stopping at the first item of the application's network profile.
        /// </summary>
        public IApplicationItem ApplicationProfileTerminalItem
        {
            get
            {
                IApplicationItem aParentItem = null;
                if (this.Direction == eDirection.Output)
                {
                    if (this is ISource)
                    {
                        aParentItem = pNavigateTargets((ISource)this);
                    }
                }
                else if (this.Direction == eDirection.Input)
                {
                    if (this is ITarget)
                    {
                        aParentItem = pNavigateSources((ITarget)this);
                    }
                }
                return aParentItem;
            }
        }
       
        
        /// <summary>
        /// The item's own Type takes precedence; only when it is null is the type taken from
        /// upstream, so an untyped target reports whatever type reaches it.
        /// </summary>
        public IType ConnectedType
        {
            get
            {
                IType type = this.Type;
                if (type == null)
                {
                    type = pNavigateSourceType(this as ITarget);
                }
                return type; ;
            }
        }

        #endregion

        #region IApplicationItem Members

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
        /// Setting the index on a container also overwrites the index of every nested field, so a
        /// value set on a field holds only until its container is set again.
        /// </summary>
        public short ExportIndex
        {
            get { return m_ExportIndex; }
            set
            {
                m_ExportIndex = value;
                if(Fields != null)
                {
                    if (Fields.Count > 0)
                    {
                        pSetFieldsExportIndex(value, Fields);
                    }
                }
            }
        }

        #endregion

        #region IStructFieldItem Members

        public bool IsFieldItem
        {
            get { return m_IsFieldItem; }
            set { m_IsFieldItem = value; }
        }

        #endregion

        #region IUserNamedItem Members

        public string UserName
        {
            get { return m_UserName; }
            set { m_UserName = value; }
        }

        #endregion

        #region IAlternableItem Members

        public ITypeInfoList AvailableTypes
        {
            get { return m_AvailableTypes; }
            set { m_AvailableTypes = value; }
        }

        #endregion
        #region IItem Members

        /// <summary>
        /// For a struct type, the result is true when any nested field that is a BaseItem is
        /// connected, checked recursively through its own IsConnected, or when the item itself has
        /// links; fields of other kinds are not consulted. Non-struct or untyped items look only at
        /// their own links.
        /// </summary>
        public bool IsConnected
        {
            get
            {
                bool bFields = false;
                if (Type != null)
                {
                    if (Type is IStructType)
                    {
                        foreach(IFieldItem item in Fields)
                        {
                            BaseItem bitem;
                            if (item is BaseItem)
                            {
                                bitem = (BaseItem)item;
                                if(bitem.IsConnected)
                                {
                                    bFields = true;
                                    break;
                                }
                            }
                        }
                        return bFields || pIsConnected(m_Targets, m_Source);
                    }
                    else
                    {
                        return pIsConnected(m_Targets, m_Source);
                    }
                }
                else
                {
                    return pIsConnected(m_Targets, m_Source);
                }
            }
        }

        #endregion
        #region ICanvasItem Members

        public GraphicPoint Location
        {
            get { return m_Location; }
            set { m_Location = value; }
        }

        #endregion

        #region IDisplayedConnectionItem Members

        public ISource Source
        {
            get { return m_Source; }
            set { m_Source = value; }
        }

        #endregion

        #region IDisplayedSourceItem Members

        /// <summary>
        /// Creates an empty list on first read, so callers always get a list they can add to; the
        /// field itself may still be null before that.
        /// </summary>
        public ITargets Targets
        {
            get
            {
                if (m_Targets == null)
                {
                    m_Targets = new Targets();
                }
                return m_Targets;
            }
        }

        #endregion

        #region IApplicationItem Members


        /// <summary>
        /// Only targets get a list, and other items return null. A list set on the item itself
        /// takes precedence over one derived from its downstream targets.
        /// </summary>
        public ITypeInfoList GetCalculatedCompatibilityList()
        {
            ITarget oIn = (this as ITarget);
            ITypeInfoList oResult = null;
            if (oIn != null)
            {
                oResult = oIn.CompatibleList;
                if (oResult == null)
                {
                    // The computation recurses, since each target without a list of its own asks
                    // its own targets in turn.
                    oResult = pCalculateCompatibilityList(this as ISource);
                }
            }
            return oResult;
        }
        /// <summary>
        /// Intersects the lists of all targets. For example, targets allowing {A, B} and {B, C}
        /// give {B}. A target with no list (null) accepts any type and is skipped. Returns null when
        /// no target has a list; if the item is not a source, the call fails.
        /// </summary>
        private ITypeInfoList pCalculateCompatibilityList(ISource oSource)
        {
            TypeInfoList oResult = null;
            if ((oSource.Targets != null) && (oSource.Targets.Count > 0))
            {
                // A list that is not a TypeInfoList comes back null from the cast and is then
                // treated like a missing list.
                oResult = oSource.Targets[0].GetCalculatedCompatibilityList() as TypeInfoList;
                for (int i = 1; i < oSource.Targets.Count; i++)
                {
                    TypeInfoList oTargetList = oSource.Targets[i].GetCalculatedCompatibilityList() as TypeInfoList;
                    if (oTargetList != null)
                        oResult = (oResult == null) ? oTargetList : oResult.Intersection(oTargetList) as TypeInfoList;
                }
            }
            return oResult;
        }
        #endregion
    }
}
