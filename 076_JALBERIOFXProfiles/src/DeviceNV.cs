/*
 * Models a device network variable. Its direction is fixed at construction, and it is not
 * permanent, so Profile files it among the volatile items. Struct types get one child DeviceNV per
 * field with the same direction. It serves its type and value, and a volatile or NV firmware
 * context, to the local and vbfx simulator interfaces. Simulator writes arrive through SetValue
 * and UpdateValue, which both set Value. Unlike DeviceCP, it keeps no default value, and a type
 * change rebuilds the fields but leaves Value alone.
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
    [Serializable]
    public class DeviceNV : DeviceItem, ISimulableOutput, vbfx::JALBERIO.FX.ISimulableInput, vbfx::JALBERIO.FX.ISimulableOutput
    {
        private eDirection m_Direction;

        public DeviceNV(string name, eDirection direction, IType type) : this (name, direction, type, false) { ;}

        public DeviceNV(string name, eDirection direction, IType type, bool mandatory) : base (name, type, mandatory)
        {
            // The direction is stored before the fields are built, because ResetFields passes
            // Direction on to each child.
            m_Direction = direction;

            // Create the fields in case it is an structure or a table
            if (type is IStructType) { pCreateFields(type); }
        }

        /// <summary>
        /// Sets the compatible list directly; a later CalculateCompList call overwrites it.
        /// </summary>
        public void SetNvoCompList(ITypeInfoList compList)
        {
            moVarTypeIDs = compList;
        }

        /// <summary>
        /// Each field type becomes a non-mandatory child with a fixed type and this NV's direction.
        /// Its position is the Index, starting at 0. Struct-typed children build their own fields
        /// in turn.
        /// </summary>
        public override void ResetFields(IReadOnlyList<IType> oFields)
        {
            int i = 0;
            DeviceNV oAuxItem;

            ClearFields();

            foreach (IType oType in oFields)
            {
                oAuxItem = new DeviceNV(oType.FieldName, Direction, oType, false);
                oAuxItem.HasFixedType = true;
                oAuxItem.IsFieldItem = true;
                oAuxItem.Parent = this;
                oAuxItem.Index = i;
                i++;

                Fields.Add(oAuxItem);
            }
        }

		#region ISimulableOutput implementation

		/// <summary>
		/// Gets the simulable refrencing context
		/// </summary>
		/// <returns>A simulable context</returns>
		public ISimulableContext GetFWContext()
        {
            // Convert.ToUInt16 throws OverflowException when the NV is not exported (ExportIndex
            // -1). The vbfx version below returns null instead.
            ushort nIdx = System.Convert.ToUInt16(ExportIndex);
            return new FWVariableDesc(nIdx, 0, m_Direction, eStorageType.ST_VOLATILE);
        }

        /// <summary>
        /// Gets the item type
        /// </summary>
        /// <returns>The item type</returns>
        public IType GetTypeInfo()
        {
            return this.Type;
        }

        /// <summary>
        /// Gets the item value
        /// </summary>
        /// <returns>The item value</returns>
        public IValue GetValue()
        {
            return this.Value;
        }

        public void UpdateValue(IValue oVal)
        {
            Value = oVal;
        }
        #endregion ISimulableOutput implementation
        #region ISimulableInput implementation

        public void SetValue(IValue val)
        {
            Value = val;
        }

        #endregion ISimulableInput implementation

        #region JALBERIO.FX simulation (the simulator window and its dispatcher)
        vbfx::JALBERIO.FX.FWContext vbfx::JALBERIO.FX.ISimulableItem.GetFWContext()
        {
            // An NV that is not exported gets no firmware context in the simulator.
            if (ExportIndex < 0)
                return null;
            return new vbfx::JALBERIO.FX.FWVariableDesc(System.Convert.ToUInt16(ExportIndex), 0, m_Direction, vbfx::JALBERIO.FX.eVarType.NV);
        }

        AbstractType vbfx::JALBERIO.FX.ISimulableItem.GetTypeInfo()
        {
            return this.Type as AbstractType;
        }

        Value vbfx::JALBERIO.FX.ISimulableItem.GetValue()
        {
            return this.Value as Value;
        }

        void vbfx::JALBERIO.FX.ISimulableInput.SetValue(Value val)
        {
            SetValue(val);
        }

        void vbfx::JALBERIO.FX.ISimulableOutput.UpdateValue(Value oVal)
        {
            UpdateValue(oVal);
        }
        #endregion

        public override eDirection Direction { get { return m_Direction; } }

        /// <summary>
        /// Not permanent, so Profile.AddItem puts it in the volatile list and numbers it among the
        /// NVs.
        /// </summary>
        public override bool IsPermanent { get { return false; } }

        /// <summary>
        /// The base type change runs first so the children are built for the new type and keyed
        /// from the existing Key.
        /// </summary>
        protected override void DoSetType(IType oType)
        {
            base.DoSetType(oType);

            // Create the fields in case it is an structure or a table
            if (oType is IStructType)
            {
                pCreateFields(oType);

                if (!string.IsNullOrEmpty(Key))
                {
                    ptSetInnerKeys(Key, Fields);
                }
            }

        }

        public override eItemCategory ItemCategory { get { return eItemCategory.SE_NV; } }

        private void pCreateFields(IType type)
        {
            IStructType structType = (IStructType)type;
            ResetFields(structType.Fields);
        }

    }
}
