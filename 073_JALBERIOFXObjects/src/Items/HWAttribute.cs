using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Objects.Items
{
    /// <summary>
    /// Hardware attribute; the device-dependent text decides whether it counts as a channel or a
    /// sensor setup.
    /// </summary>
    [Serializable]
    public class HWAttribute : Attribute
    {

        private string msDeviceDependent;

        private string ID_CHANNEL = "Channel";
        private string ID_SETUP = "Setup";
        #region Constructors
        public HWAttribute(string name, bool visible, FWInfo fwInfo, string deviceDependent)
            :
            base(name, visible, eAttributeType.DeviceDependent, fwInfo)
        {
            msDeviceDependent = deviceDependent;
        }
        public HWAttribute(string name, JALBERIO.Common.Types.IType type, bool visible, FWInfo fwInfo)
            :
            base(name, visible, eAttributeType.DeviceDependent, type, fwInfo)
        {
            // The type's name serves as the device-dependent text for this constructor.
            msDeviceDependent = type.Name;

            // if the attribute is of type structure => create the fields
            if (type is IStructType)
            {
                int index = 0;
                ClearFields();

                foreach (JALBERIO.Common.Types.IType fieldType in ((IStructType)(object)type).Fields)
                {
                    if (fieldType.HasDefault)
                    {
                        Object o = fieldType.Default;
                    }
                    HWAttribute attribute = new HWAttribute(fieldType.FieldName, fieldType, visible, fwInfo);
                    attribute.Parent = this;
                    attribute.Index = index;
                    index++;
                    this.Fields.Add(attribute);
                }
            }
        }
        #endregion

        #region IHWAttribute Members
        public string DeviceDependent
        {
            get
            {
                return msDeviceDependent;
            }
        }
        /// <summary>
        /// Substring test, case-sensitive; throws when the first constructor received a null
        /// device-dependent value.
        /// </summary>
        public bool IsChannel
        {
            get
            {
                return msDeviceDependent.Contains(ID_CHANNEL);
            }
        }
        /// <summary>
        /// Checked only after IsChannel in MacroAttribute, so text containing both "Channel" and
        /// "Setup" resolves as a channel there.
        /// </summary>
        public bool IsSensorSetup
        {
            get
            {
                return msDeviceDependent.Contains(ID_SETUP);
            }
        }
        #endregion
    }
}
