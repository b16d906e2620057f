extern alias vbfx;
using System;
using System.Linq;
using System.Text;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Profiles
{
    [Serializable]
    public abstract class DeviceItem : BaseItem, IDeviceItem, IGraphicTarget, ISource, vbfx::JALBERIO.FX.ISource, vbfx::JALBERIO.FX.ITarget
    {
        private bool mbMandatory;
        private int m_nPresentationOrder;

        protected JALBERIO.Common.Types.ITypeInfoList moVarTypeIDs = null;

        private IGraphicPath m_GraphicPath;
        private bool mbVisible;
        private bool mbUIVisible;
        private bool mbUIWritable;
        private bool mbCanChangeVisibility;
        private bool mbCanChangeUIVisibility;

        public abstract void ResetFields(IReadOnlyList<IType> oFields);

        /// <summary>
        ///  Default constructor
        /// </summary>
        public DeviceItem() : this("", "", null, false) { ;}

        public DeviceItem(string name) : this(name, name) { ;}

        public DeviceItem(string name, string userName) : this(name, userName, null, false) {;}

        public DeviceItem(string name, IType oType, bool mandatory) : this(name, name, oType, mandatory) { ;}

        /// <summary>
        /// New items start visible on the canvas, hidden and read-only in the UI, with both
        /// visibility flags changeable.
        /// </summary>
        public DeviceItem(string name, string userName, IType oType, bool mandatory) : base (name, userName, oType)
		{
            mbMandatory = mandatory;
            mbVisible = true;
            mbUIVisible = false;
            mbUIWritable = false;
            mbCanChangeVisibility = true;
            mbCanChangeUIVisibility = true;
        }

        /// <summary>
        /// Builds a mandatory item from a field, keeping its parent and position within that
        /// parent.
        /// </summary>
        public DeviceItem(IFieldItem strItem) : this(strItem.Name, strItem.Type, true)
        {
            Parent = strItem.Parent;
            Index = strItem.Index;
        }

        /// <summary>
        /// Caches the intersection in CompatibleList; it goes stale when targets change until this
        /// is called again.
        /// </summary>
        public void CalculateCompList()
        { moVarTypeIDs = pCalculateCompList(); }

        protected void SetCanChangeVisibility(bool visible)
        { mbCanChangeVisibility = visible; }

        protected void SetCanChangeUIVisibility(bool visible)
        { mbCanChangeUIVisibility = visible; }


        #region IDeviceItem implementation

        short IDeviceItem.PositionIndex
        {
            // The cast truncates values above Int16.MaxValue.
            get { return (short)PositionIndex; }
            set { PositionIndex = value; }
        }

        /// <summary>
        /// Determindes if the device item (a CP) has any connection to a NV which is a producer
        /// </summary>
        public bool HasProducer
        {
            get
            {
                bool retValue = false;

                // An unconnected item never reports a producer, whatever its direction.
                if (IsConnected)
                {
                    //CPs are producers in cross connections
                    if (this.Direction == eDirection.Input)
                    {
                        retValue = true;
                    }
                    else
                    {
                        // For outputs, a producer exists only when the connector finds a source
                        // feeding this item.
                        retValue = (Connector.GetOutputSource(this) != null);
                    }
                }

                return retValue;
            }
        }

        public bool IsExported
        {
            get
            {
                // An export index of -1 marks the item as not exported; any other value, zero
                // included, counts as exported.
                if (this.m_ExportIndex == -1)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
        }

        public bool IsMandatory
        {
            get { return mbMandatory; }
            set { mbMandatory = value; }
        }

        public virtual bool IsVisible
        {
            get { return mbVisible; }
            // Writes are ignored silently when the item locks visibility, so the old value stays.
            set { if (CanChangeVisibility) mbVisible = value; }
        }

        public virtual bool IsUIVisible
        {
            get { return mbUIVisible; }
            set { if (CanChangeUIVisibility) mbUIVisible = value; }
        }

        public virtual bool IsUIWritable
        {
            // Writability is only reported while the item is UI-visible; the stored flag survives
            // hiding and reappears when it becomes visible again.
            get { return (this.IsUIVisible && mbUIWritable); }
            set { mbUIWritable = value; }
        }

        public virtual bool CanChangeVisibility
        { get { return mbCanChangeVisibility; } }

        public virtual bool CanChangeUIVisibility
        { get { return mbCanChangeUIVisibility; } }

        public ITypeInfoList CompatibleList
        {
             get { return moVarTypeIDs; }
             set { moVarTypeIDs = value; }
         }

        /// <summary>
        /// Builds the types every connected target accepts: the intersection of all target
        /// compatibility lists. With no targets the result is an empty list, never null.
        /// </summary>
        private ITypeInfoList pCalculateCompList()
        {
            JALBERIO.FX.Common.TypeInfoList rslt = new JALBERIO.FX.Common.TypeInfoList();
            if ((m_Targets != null) && (m_Targets.Count > 0))
            {
                rslt = new  JALBERIO.FX.Common.TypeInfoList();
                bool bTypeCompArr;
                // Get the less restrictive target compatible list
                var minTargetCompList = m_Targets[0].CompatibleList;
                foreach (ITarget tget in m_Targets)
                {
                    if (tget.CompatibleList.Count < minTargetCompList.Count)
                    {
                        minTargetCompList = tget.CompatibleList;
                    }
                }
                
                // find compatibilities 
                foreach (ITypeInfo typeinfo in minTargetCompList)
                {
                    bTypeCompArr = true;
                    String numericID = typeinfo.Id.ToString();
                    // The list being scanned is one of the targets, so it is checked against
                    // itself too; that check always passes.
                    foreach (ITarget NVTget in m_Targets)
                    {
                        if (!NVTget.CompatibleList.ContainsType(numericID))
                        {
                            bTypeCompArr = false;
                            break;
                        }
                    }
                    // The id is added as its decimal text, so the result holds ids as strings, not
                    // as type objects.
                    if ( bTypeCompArr) rslt.Add(numericID);
                }
            }
            return rslt;
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("Key: ");
            sb.Append(Key);
            sb.Append(", ");

            sb.Append("Name: ");
            sb.Append(Name);
            sb.Append(", ");

            sb.Append("Type: ");
            if (Type != null)
            {
                sb.Append(Type.NumericID.ToString());
            }
            else
            {
                sb.Append("<NULL>");
            }
            sb.Append(", ");

            sb.Append("Permanent: ");
            sb.Append(IsPermanent.ToString());

            return sb.ToString();
        }

        public IGraphicPath PathToSource
        {
            get { return m_GraphicPath; }
            set { m_GraphicPath = value; }
        }

        /// <summary>
        /// Use custom presentation order
        /// </summary>
        public int PresentationOrder { get => m_nPresentationOrder; set => m_nPresentationOrder = value; }

        #endregion IDeviceItem implementation

        #region ISource implementation
        JALBERIO.Common.Items.ITargets ISource.Targets
        {
            get
            {
                return Targets;
            }
        }
        JALBERIO.Common.Types.ITypeInfoList ITarget.GetCalculatedCompatibilityList()
        {
            return GetCalculatedCompatibilityList();
        }
        JALBERIO.Common.Items.ISource ITarget.Source
        {
            get
            {
                return Source;
            }
            set
            {
                Source = value;
            }
        }
        #endregion ISource implementation

        #region VB 050 ISource/ITarget implementation
        // The VB object items (073) link to device items through these: the objects an input feeds,
        // the object output that feeds an output. The network side stays on the ISource/ITarget above.
        private vbfx::JALBERIO.FX.Targets m_ObjectTargets;
        private vbfx::JALBERIO.FX.ISource m_ObjectSource;

        /// <summary>
        /// Connected on the network side or to the objects.
        /// </summary>
        public new bool IsConnected
        {
            get { return base.IsConnected || m_ObjectSource != null || (m_ObjectTargets != null && m_ObjectTargets.Count > 0); }
        }

        vbfx::JALBERIO.FX.Targets vbfx::JALBERIO.FX.ISource.Targets
        {
            get
            {
                if (m_ObjectTargets == null)
                    m_ObjectTargets = new vbfx::JALBERIO.FX.Targets();
                return m_ObjectTargets;
            }
        }
        vbfx::JALBERIO.FX.ISource vbfx::JALBERIO.FX.ITarget.Source
        {
            get { return m_ObjectSource; }
        }
        vbfx::JALBERIO.FX.BaseLink vbfx::JALBERIO.FX.ITarget.Link
        {
            get { return null; }
        }
        vbfx::JALBERIO.FX.Types.VariableTypeIDs vbfx::JALBERIO.FX.ITarget.CompatibleList
        {
            get { return null; }
        }
        vbfx::JALBERIO.FX.BaseLink vbfx::JALBERIO.FX.ITarget.AddSource(vbfx::JALBERIO.FX.ISource src)
        {
            m_ObjectSource = src;
            return null;
        }
        void vbfx::JALBERIO.FX.ITarget.Clear()
        {
        }
        #endregion VB 050 ISource/ITarget implementation
    }
}
