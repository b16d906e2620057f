/*
 * Models an object output that holds its own type and value. For a struct type it also holds one
 * child Output per field, built recursively because each field is itself an Output. GetFWContext
 * works out where the output lives in the simulated firmware data from its root output's container
 * and FW info. UpdateType swaps the type and rebuilds the field children.
 */
using System;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Simulator;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Objects.Items
{
	/// <summary>
	/// class that represents the Output concept.
	/// </summary>

	[Serializable]
	public class Output : ObjectItem, IOutput
	{
        private bool mbInternal;
        private string msTypeID;
        private bool mbTypeDependent;
        private FWInfo moFWInfo;

        public Output(string name, IType oType, bool visible)
            : this(name, oType, visible, null, false, false, false)
        {
        }
        /// <summary>
        /// Default reference for plain outputs; GatewayOutput declares its own Reference, which
        /// hides this one.
        /// </summary>
        string m_reference = "0000";

        public Output(string name, IType varType, bool visible, FWInfo fwInfo, bool @internal, bool displayOverridable, bool typeDependent)
            : base(name, varType, visible, fwInfo, false, name)
        {
            // TypeID is the type's NumericID as text, or empty when no type is given.
            this.msTypeID = "";
            if (varType != null)
                this.msTypeID += varType.NumericID;
            this.mbInternal = @internal;
            this.IsUIWritable = displayOverridable;
            this.mbTypeDependent = typeDependent;

            this.pCreateFields(varType, visible, fwInfo, @internal, displayOverridable, typeDependent);
            SetCanChangeUIVisibility(true);
        }

        public bool IsInternal
        {
            get
            {
                return this.mbInternal;
            }
        }
        public bool IsTypeDependent
        {
            get { return this.mbTypeDependent; }
        }
        /// <summary>
        /// A field output appends "." and its own name to the base complete name. A top-level
        /// output is named by the container's user name, a dot and the base name, so with no
        /// container the name starts with the dot.
        /// </summary>
        public override string CompleteName
        {
            get
            {
                string completeName = "";
                if (this.Parent != null)
                {
                    //Item is a field
                    completeName = base.CompleteName + "." + base.Name;
                }
                else 
                {
                    if (this.ContainerObject != null)
                        completeName = this.ContainerObject.UserName;
                    completeName = completeName + "." + base.CompleteName;
                }
                return completeName;
            }
        }
        public override eDirection Direction
        {
            get { return eDirection.Output; }
        }
        public string Reference
        {
            get { return m_reference; }
            set { m_reference = value; }
        }
        public string TypeID
        {
            get { return this.msTypeID; }
        }

        /// <summary>
        /// The type is assigned before the fields are rebuilt because pCreateFields reads the field
        /// list from this.Type; the FW size follows the type length.
        /// </summary>
        public void UpdateType(IType oType)
        {
            this.msTypeID = oType.NumericID.ToString();
            this.FWInfo.SetSize((byte)oType.Length);
            this.Type = oType;

            this.pCreateFields(oType, this.mbVisible, (FWInfo)this.FWInfo, this.mbInternal, this.IsUIWritable, this.mbTypeDependent);
        }
        #region Private Methods

        /// <summary>
        /// Existing fields are cleared first, so a rebuild never duplicates children, and a type
        /// that is not a struct ends with no fields.
        /// </summary>
        private void pCreateFields(IType VarType, bool visible, FWInfo FWInfo, bool @internal, bool displayOverridable, bool typeDependent)
        {
            this.ClearFields();

            if (VarType is IStructType)
            {
                int i = 0;
                // Fields are read from this.Type, while the test above uses VarType, so both must
                // refer to the same type, as UpdateType ensures by assigning Type first.
                foreach (IType oFld in ((IStructType)this.Type).Fields)
                {
                    Output oStrOutput = new Output(oFld.FieldName, oFld, visible, FWInfo, @internal, displayOverridable, typeDependent);

                    // Force IsFieldItem property to true as it is not when the constructor is invoked
                    oStrOutput.IsFieldItem = true;
                    // Item fields are all fixed
                    oStrOutput.HasFixedType = true;
                    // Parent must be assigned afterwards otherwise it fails when calculating the variable name
                    oStrOutput.Parent = this;
                    // Indexes run from 0 in the order the struct lists its fields.
                    oStrOutput.Index = i;
                    i++;
                    this.Fields.Add(oStrOutput);
                }
            }
        }

        #endregion

        public ISimulableContext GetFWContext()
        {
            ushort nExecOrder;
            ushort nOffset = 0;
            ushort nLength;
            eFwDBType oType = eFwDBType.FromObject;
            Output var = this;

            // If it is an internal output it is a field item, so get its root
            if (var.ContainerObject == null)
                var = (Output)var.RetrieveRoot();

            // When the root output's container has a negative execution order, the output has no
            // firmware context and yields null.
            if (var.ContainerObject.ExecOrder < 0)
                return null;

            // Convert.ToUInt16 throws OverflowException for values above 65535.
            nExecOrder = Convert.ToUInt16(var.ContainerObject.ExecOrder);

            if (var.FWInfo != null)
                nOffset = Convert.ToUInt16(var.FWInfo.Offset);

            // Offset and length come from the root output, while the data block type below comes
            // from this output's own FW info.
            nLength = Convert.ToUInt16(var.Type.Length);

            if (this.FWInfo != null)
                oType = this.FWInfo.Type;

            // If we are simulating a GW object output mask D/B type
            if (oType == eFwDBType.FromObject)
                oType = eFwDBType.EepromOrBackup;	// This covers NV and RAM items

            return new FWObjectItemDesc(nExecOrder, 0, eDirection.Output, nOffset, nLength, oType);
        }
        #region IFwOutput members
        public IType GetTypeInfo()
        {
            return this.Type;
        }

        public IValue GetValue()
        {
            return this.Value;
        }

        public void SetValue(IValue val)
        {
            this.Value = val;
        }

        public void UpdateValue(IValue oVal)
        {
            this.Value = oVal;
        }
        #endregion

        #region ICompilableItem Members
        public override eItemCategory ItemCategory
        {
            get { return eItemCategory.IC_OUTPUT_IO; }
        }
        #endregion
    }
}
