/*
 * Behavior attribute whose type can be a structure, an enumeration or the unit selector. For a
 * structure type, the constructor builds one child BehaviorAttribute per field, recursively for
 * nested structures, numbered from 0 with this attribute as parent. For enumeration values,
 * CurrentState maps the value to its matching state, and GetRawValue returns that state's raw
 * byte. Setting Value also builds a type from the value's numeric form and has the container
 * object reset the items that depend on it.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Objects;

using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class BehaviorAttribute : Attribute
    {
        const string ATT_TYPE_NAME = "Types";
        const string ATT_UNIT_NAME = "Units";

         #region Constructors

        public BehaviorAttribute(string name, bool visible, JALBERIO.Common.Types.IType type, FWInfo fwInfo)
            :
            base(name, visible, eAttributeType.Behavior, type, fwInfo)
        {
            // if the attribute is of type structure => create the fields
            if (type is IStructType) 
            {
                int index = 0;
                // Starts from an empty field list so that each child's Index equals its position
                // in Fields.
                ClearFields();

                foreach(JALBERIO.Common.Types.IType fieldType in ((IStructType)(object)type).Fields)
                {
                    if (fieldType.HasDefault)
                    {
                        Object o = fieldType.Default;
                    }
                    BehaviorAttribute attribute = new BehaviorAttribute(fieldType.FieldName, visible, fieldType, fwInfo);
                    attribute.Parent = this;
                    attribute.Index = index;
                    index++;
                    this.Fields.Add(attribute);
                }
            }
        }
        #endregion

        public JALBERIO.Common.Types.IStates States
        {
            get
            {
                // Valid only when Type is an enumeration type; otherwise the cast throws.
                return ((IEnumType)(object)Type).States;
            }
        }
        #region IAttribute Members
        public bool IsUnit
        {
           get
            {
                // Recognised by name alone: an attribute named exactly "Units" (case-sensitive) is
                // the unit attribute, whatever its type.
                if ((this.Name == ATT_UNIT_NAME))
                    return true;
                return false;
            }
        }

        public bool IsType
        {
           get
            {
                if (this.Name == ATT_TYPE_NAME)
                    return true;
                return false;
            }
        }
      
        #endregion

        public JALBERIO.Common.Types.IAttributeState CurrentState()
        {
            // Turns the enum value into its state number and returns the first state of the type
            // with the same number, or null if none has it.
            int value =((IEnumValue)(object)this.Value).ToState().Value;
            foreach (IState state in ((IEnumType)(object)this.Type).States)
            {
                IAttributeState attributeState = (IAttributeState)state;
                if(attributeState.Value == value)
                    return attributeState;
            }
            return null;

        }

        public override byte[] GetRawValue()
        {
            // Returns a single byte; if no state matches, CurrentState returns null and this line
            // throws NullReferenceException.
            byte[] b = new byte[] { CurrentState().RawValue };
            return b;
        }
        #region IItem Mambers
        public override IValue Value
        {
            get
            {
                return base.Value;
            }
            set
            {

                // The value is stored first, so it is kept even if building the type or the reset
                // below throws; the value must be an enum value and ContainerObject must be set.
                base.Value = value;
                JALBERIO.Common.Types.TypeBuilder build = JALBERIO.Common.Types.TypeBuilder.GetInstance();
                IType type = build.Build(((IEnumValue)(object)value).ToNumeric().ToString());
                this.ContainerObject.ResetUnitDependentItems(type);
            }
        }
        #endregion
    }
}
