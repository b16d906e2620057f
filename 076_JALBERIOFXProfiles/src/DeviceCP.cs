/*
 * Models a device configuration property: it is always an input, it is permanent, and it keeps a
 * default value that it can reset to. For struct types it builds one child DeviceCP per field. It
 * serves its type, value and a firmware context to two simulator interfaces: the local
 * ISimulableInput and the vbfx ones. Both build the context from ExportIndex with the CP storage
 * or variable kind. Setting a new type through DoSetType rebuilds the fields, re-keys them, and
 * resets both the default and the value to the new type's default. Its category depends on whether
 * anything feeds it.
 */
extern alias vbfx;
using System;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common.Simulator;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Profiles
{
    /// <summary>
    /// Class to manage a device CP (configuration property)
    /// </summary>
    [Serializable]
    public class DeviceCP : DeviceItem, ISimulableInput, IDeviceCP, vbfx::JALBERIO.FX.ISimulableInput
    {
        /// <summary>
        /// The value ResetToDefault restores. The four-argument constructor fills it from the given
        /// value or the type default, and DoSetType replaces it on each type change.
        /// </summary>
        private IValue moDefVal;

        /// <summary>
        /// Constructor with the default constructor
        /// </summary>
        /// <param name="name"></param>
        /// <param name="type"></param>
        /// <param name="mandatory"></param>
        public DeviceCP(string name, IType type, bool mandatory) : this (name, type, mandatory, null)
        {
            // This runs after the four-argument constructor. The order matters: DeviceItem's
            // setters only write while the matching CanChange flag is true. Setting the flags
            // first and then locking keeps the CP visible and writable in the UI. Through the
            // four-argument constructor alone, a CP stays UI-hidden.
            IsUIVisible = true;
            IsUIWritable = true;
            SetCanChangeVisibility(false);
            SetCanChangeUIVisibility(false);
        }

        /// <summary>
        /// Constructor with default value
        /// </summary>
        /// <param name="name"></param>
        /// <param name="type"></param>
        /// <param name="defaultVal"></param>
        public DeviceCP(string name, IType type, bool mandatory, IValue defaultVal) : base(name, type, mandatory)
        {
            // Create the fields in case it is an structure or a table
            if (type is IStructType) { pCreateFields(type); }

            // A null default falls back to the default of the item's type.
            if (defaultVal != null)
            {
                moDefVal = defaultVal;
            }
            else
            {
                moDefVal = Type.GetDefault();
            }

            // The current value starts out equal to the default.
            Value = moDefVal;
        }

        public override eDirection Direction
        { get { return eDirection.Input; } }

        public IValue DefaultValue { get { return moDefVal; } }

        /// <summary>
        /// A CP counts as explicit when its ITarget Source is null, that is, when nothing feeds it;
        /// ItemCategory uses this to choose SE_EXPLICIT_CP or SE_FIXED_CP.
        /// </summary>
        public bool IsExplicit
        {
            get
            {
                ITarget tget = this as ITarget; 
                return (tget.Source == null);
            }
        }

        public override void ResetToDefault()
        { Value = moDefVal; }

        /// <summary>
        /// Replaces the children with one DeviceCP per field type. Each child gets that type's
        /// default, a fixed type, the field flag, this item as parent, and its position as Index
        /// (0, 1, 2 in order). A child of struct type builds its own fields in its constructor, so
        /// nesting recurses to any depth.
        /// </summary>
        public override void ResetFields(IReadOnlyList<IType> oFields)
        {
            int i = 0;
            DeviceCP oAuxItem;

            ClearFields();

            IValue defValue;
            foreach (IType oType in oFields)
            {
                defValue = null;
                defValue = oType.GetDefault();
                oAuxItem = new DeviceCP(oType.FieldName, oType, false, defValue);
                oAuxItem.HasFixedType = true;
                oAuxItem.IsFieldItem = true;
                oAuxItem.Parent = this;
                oAuxItem.Index = i;
                i++;

                Fields.Add(oAuxItem);
            }
        }

        #region ISimulableInput implementation

        public void SetValue(IValue val)
        {
            Value = val;
        }

        /// <summary>
        /// Gets the simulable refrencing context
        /// </summary>
        /// <returns>A simulable context</returns>
        public ISimulableContext GetFWContext()
        {
            // Convert.ToUInt16 throws OverflowException for an ExportIndex below 0 or above 65535,
            // so this expects an exported CP.
            ushort nIdx = System.Convert.ToUInt16(this.ExportIndex);
            return new FWVariableDesc(nIdx, 0, this.Direction, eStorageType.ST_CP);
        }

        /// <summary>
        /// Gets the item type
        /// </summary>
        /// <returns>The item type</returns>
        public IType GetTypeInfo()
        {
            return Type;
        }

        /// <summary>
        /// Gets the item value
        /// </summary>
        /// <returns>The item value</returns>
        public IValue GetValue()
        {
            return Value;
        }

        #endregion ISimulableInput implementation

        #region JALBERIO.FX simulation (the simulator window and its dispatcher)
        vbfx::JALBERIO.FX.FWContext vbfx::JALBERIO.FX.ISimulableItem.GetFWContext()
        {
            return new vbfx::JALBERIO.FX.FWVariableDesc(System.Convert.ToUInt16(this.ExportIndex), 0, this.Direction, vbfx::JALBERIO.FX.eVarType.CP);
        }

        AbstractType vbfx::JALBERIO.FX.ISimulableItem.GetTypeInfo()
        {
            // The as-casts here and in GetValue give null when the type or value is not of the
            // vbfx class.
            return Type as AbstractType;
        }

        Value vbfx::JALBERIO.FX.ISimulableItem.GetValue()
        {
            return Value as Value;
        }

        void vbfx::JALBERIO.FX.ISimulableInput.SetValue(Value val)
        {
            SetValue(val);
        }
        #endregion

        /// <summary>
        /// Being permanent, Profile.AddItem files the CP in the permanent list.
        /// </summary>
        public override bool IsPermanent
        { get { return true; } }

        private void pCreateFields(IType type)
        {
            IStructType structType = (IStructType)type;
            ResetFields(structType.Fields);
        }

        /// <summary>
        /// The base type change comes first so that Key and Fields are in place before the children
        /// are rebuilt and keyed.
        /// </summary>
        protected override void DoSetType(IType oType)
        {
            base.DoSetType(oType);

            // Create the fields in case it is an structure or a table
            if (oType is IStructType)
            {
                pCreateFields(oType);

                // The children are keyed from this item's Key only when one is already set.
                if (!string.IsNullOrEmpty(Key))
                {
                    ptSetInnerKeys(Key, Fields);
                }
            }

            // A null type clears both the default and the value.
            if (oType != null)
            {
                moDefVal = oType.GetDefault();
                Value = oType.GetDefault();
            }
            else
            {
                moDefVal = null;
                Value = null;
            }
        }

        public override eItemCategory ItemCategory
        {
            get
            {
                if (this.IsExplicit)
                    return eItemCategory.SE_EXPLICIT_CP;
                else
                    return eItemCategory.SE_FIXED_CP;
            }
        }
    }
}
