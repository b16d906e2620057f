/*
 * Represents a network variable item of a profile that can be drawn as a graphic target and linked
 * as both source and target. Its direction is fixed at construction. Whenever its type is a
 * structure, it builds one child NetworkNV per structure field, so nested structures expand
 * recursively through the child constructor. Changing the type later rebuilds the children and, if
 * a key is already set, pushes that key down to them. The interface members forward to inherited
 * state.
 */
using System;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Profiles
{
    [Serializable]
    public class NetworkNV : NetworkItem, IGraphicTarget, IConnectionItem, ISource
    {
        private const byte NVI_DESC_TABLE_HIGH_BYTE = (byte)174;
        private const byte NVO_DESC_TABLE_HIGH_BYTE = (byte)142;

        private const byte CONFIG_TABLE_ADD_INDEX = (byte)15;
        private const byte CONFIG_TABLE_AUTH = (byte)0;
        private const byte CONFIG_TABLE_SERVICE = (byte)0;
        private const byte CONFIG_TABLE_TURN_AROUND = (byte)0;

        private const byte NULL_BYTE = 0;
        private const int BYTE_LENGHT = 8;

        private eDirection mDirection = 0;

        private IGraphicPath m_GraphicPath;

        /// <summary>
        /// Convenience form: the item is visible, not mandatory and not itself a structure field.
        /// </summary>
        public NetworkNV(string name, IType type, eDirection direction)
            : this(name, type, true, false, direction, false)
        {
        }

        public NetworkNV(string name, IType type, bool visible, bool mandatory, eDirection direction, bool isField)
            : base(name, type, visible, mandatory, isField)
        {
            // Direction must be stored before the fields are built, because each child copies
            // this.Direction. Reversing the two steps would give the children the initial value 0
            // instead.
            this.mDirection = direction;
            if (type is IStructType)
            {
                this.pCreateFields(type);
            }

            this.Offset = 0;
        }


        #region IConnectionItem Members

        public ITypeInfoList CompatibleList
        {
            get
            {
                return null;
            }
            set
            {
            }
        }


        public override eDirection Direction
        {
            get
            {
                return this.mDirection;
            }
        }

        public override bool IsPermanent
        {
            get
            {
                return false;
            }
        }


        /// <summary>
        /// The base type change runs first. A structured type then replaces all child items, and
        /// the parent's key is re-applied to the freshly built children. A null or empty key skips
        /// that step.
        /// </summary>
        protected override void DoSetType(IType oType)
        {
            base.DoSetType(oType);
            if (oType is IStructType)
            {
                this.pCreateFields(oType);
                if (!String.IsNullOrEmpty(this.Key))
                {
                    this.ptSetInnerKeys(this.Key, this.Fields);
                }
            }
        }

        public override eItemCategory ItemCategory
        {
            get { return eItemCategory.NetworkVolatile; }
        }

        /// <summary>
        /// Existing children are cleared first. Each structure field then becomes a child that
        /// keeps the field's name and type, is locked to that type, points back to this item as
        /// parent and takes the next index. For example, a structure with three fields yields
        /// children indexed 0, 1 and 2, all with the parent's direction.
        /// </summary>
        private void pCreateFields(IType type)
        {
            int lIndex = 0;
            IStructType oStructType = (IStructType)type;
            if (this.Fields != null)
            {
                this.ClearFields();
            }

            foreach (IType oType in oStructType.Fields)
            {
                NetworkNV oNueItem = new NetworkNV(oType.FieldName, oType, true, false, this.Direction, true);
                oNueItem.HasFixedType = true;
                oNueItem.Parent = this;
                oNueItem.Index = lIndex;
                lIndex++;
                this.Fields.Add(oNueItem);
            }
        }
        #endregion

        #region IGraphicTarget Members
        public IGraphicPath PathToSource
        {
            get
            {
                return m_GraphicPath;
            }
            set
            {
                m_GraphicPath = value;
            }
        }

        #endregion

        #region ITarget Members
        /// <summary>
        /// These explicit interface members forward to the inherited members of the same name, so
        /// the item acts as target and source through its own state.
        /// </summary>
        ITypeInfoList ITarget.GetCalculatedCompatibilityList()
        {
            return this.GetCalculatedCompatibilityList();
        }

        JALBERIO.Common.Items.ISource ITarget.Source
        {
            get
            {
                return this.Source;
            }
            set
            {
                this.Source = value;
            }
        }

        #endregion

        #region ISource Members

        ITargets ISource.Targets
        {
            get
            {
                return this.Targets;
            }
        }

        #endregion

    }
}
