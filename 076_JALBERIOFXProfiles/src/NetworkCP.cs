using System;
using System.IO;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Profiles
{
    [Serializable]
    public class NetworkCP : NetworkItem, ISource
    {
        private IValue moDefVal;

        public NetworkCP(string name, IType type):this (name, type, null, true, false, false) {}

        public NetworkCP(string name, IType type, IValue defaultVal) : this(name, type, defaultVal, true, false, false) { ;}

        public NetworkCP(string name, IType type, bool visible, bool mandatory) : this(name, type, null, visible, mandatory, false) { ;}

        /// <summary>
        /// The base constructor runs first, so a struct CP uses up an array or struct number before
        /// its fields are built. Fields pass isField and never use up one.
        /// </summary>
        public NetworkCP(string name, IType type, IValue defaultVal, bool visible, bool mandatory, bool isField): base (name, type, visible, mandatory, isField)
        {
            // Create the fields in case it is an structure or a table
            if (type is IStructType) { pCreateFields(type); }

            // A null default is kept, so for scalar types DefaultValue returns null until the type
            // is set again.
            moDefVal = defaultVal;

            Offset = 0;
        }
		
        public IValue DefaultValue
        {
            get
            {
                string defValue = null;
                IValue ret_val = null;

                // Struct defaults come from the field types, not from moDefVal. Each field adds
                // its text plus a space, e.g. fields 5 and 0 give "5 0 ", a text type of length 4.
                if (Type is IStructType)
                {
                    foreach (IFieldItem oField in Fields)
                    {
                        defValue = String.Format("{0}{1}{2}", defValue, pFieldDefValue(oField), " ");
                    }
                    // With zero fields defValue stays null and Length throws.
                    IType aux_type = TypeBuilder.BuildText(defValue.Length);
                    ret_val = aux_type.CreateValue(defValue);
                }
                else
                {
                    ret_val = moDefVal;
                }
                return ret_val;
            }
        }

        /// <summary>
        /// Struct fields are joined as hex with no separators; a scalar serializes the stored
        /// default in binary form.
        /// </summary>
        public string RawDefaultValue
        {
            get
            {
                string defValue = null;
                MemoryStream stream = new MemoryStream();
                if (Type is IStructType)
                {
                    foreach (IFieldItem oField in Fields)
                    {
                        defValue = String.Format("{0}{1}", defValue, pFieldRawDefValue(oField));
                    }
                }
                else
                {
                     ((ITypeEx)Type).Serialize(stream, moDefVal, eSerializedFormat.Binary);
                     defValue = BaseConverter.ByteToHex(stream.ToArray());
                }

                return defValue;
            }
        }

        public override void ResetToDefault()
        { Value = moDefVal;}
        
        public override eDirection Direction
        { get { return eDirection.Input; } }

        public override bool IsPermanent
        { get { return true; } }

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

        public override eItemCategory ItemCategory { get { return eItemCategory.SE_CP; } }

        private void pCreateFields(IType type)
        {
            int i = 0;
            IStructType structType = (IStructType)type;
            NetworkCP oAuxItem;

            ClearFields();

            foreach (IType oType in structType.Fields)
            {
                // Field CPs are visible, optional and marked as fields, so they never take an
                // index from the static counters.
                oAuxItem = new NetworkCP(oType.FieldName, oType, null, true, false, true);
                oAuxItem.HasFixedType = true;
                oAuxItem.Parent = this;
                oAuxItem.Index = i;
                i++;

                Fields.Add(oAuxItem);
            }
        }

        private string pFieldRawDefValue(IFieldItem oField)
        {
            string defValue = null;
            if (oField.Type is IStructType)
            {
                IStructItem oNetworkItem = (IStructItem)oField;
                foreach (IFieldItem oAuxField in oNetworkItem.Fields)
                {
                    defValue = String.Format("{0}{1}", defValue, pFieldRawDefValue(oAuxField));
                }
            }
            else
            {
                MemoryStream stream = new MemoryStream();
                IValue aux_value = oField.Type.GetDefault();
                ((ITypeEx)oField.Type).Serialize(stream, aux_value, eSerializedFormat.Binary);
                defValue = BaseConverter.ByteToHex(stream.ToArray());
            }
            return defValue;
        }

        /// <summary>
        /// Only numeric and enum leaves produce text; other leaf types give null, which
        /// String.Format writes as empty.
        /// </summary>
        private string pFieldDefValue(IFieldItem oField)
        {
            string defValue = null;
            if (oField.Type is IStructType)
            {
                IStructItem oNetworkItem = (IStructItem)oField;
                foreach (IFieldItem oAuxField in oNetworkItem.Fields)
                {
                    defValue = String.Format("{0}{1}{2}", defValue, pFieldDefValue(oAuxField), " ");
                }
            }
            else
            {
                IValue aux_value = oField.Type.GetDefault();
                if (oField.Type is INumericType)
                {
                    defValue = aux_value.ToString();
                }
                else if (oField.Type is IEnumType)
                {
                    IEnumValue auxx = (IEnumValue)aux_value;
                    // Enum defaults are written as the numeric state value, not its name.
                    defValue = auxx.ToState().Value.ToString();
                }
            }
            return defValue;
        }

        #region ISource implementation

        ITargets ISource.Targets
        {
            get
            {
                return Targets;
            }
        }

        #endregion ISource implementation
    }
}
