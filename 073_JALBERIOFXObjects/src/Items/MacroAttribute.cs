/*
 * Macro attribute that stands in for one or more target attributes and forwards to them. The reads
 * of AttributeType, DefaultValue, Value, Type, Min, Max and HwAttributeType come from the first
 * target only, while writes to Value, Type and SetValue go to every target. A target can itself be
 * a macro attribute, so these getters follow the first-target chain down to a standard or hardware
 * attribute. With no targets, the reads fall back to NotAttribute, null, float.MinValue,
 * float.MaxValue or None.
 */
using System;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;

using JALBERIO.Common.Objects.Items;

namespace JALBERIO.FX.Objects.Items
{
    [Serializable()]
    public class MacroAttribute : Attribute, IMacroAttribute
    {
        /// <summary>
        /// Created visible and without a type of its own, since Type always reads from the targets.
        /// </summary>
        public MacroAttribute(string name, string key)
            :
            base(name, true)
        {
            Key = key;
        }

        #region IMacroAttribute Members

        public float Max
        {
            get
            {
                // Stays float.MaxValue when there is no target, or when the first target is
                // neither a standard attribute nor a macro attribute.
                float max = float.MaxValue;

                // AttributeType here is the first target's type, so this test is about the target,
                // not this object.
                if (AttributeType == eAttributeType.Configuration ||
                    AttributeType == eAttributeType.Standard)
                {
                    if (this.Targets != null && this.Targets.Count > 0)
                    {
                        // Only the first target counts: a macro whose first target is a standard
                        // attribute with Max 100 reports 100, even if a later target has Max 50.
                        IAttribute attribute = this.Targets[0] as IAttribute;

                        IStandardAttribute standardAttribute = attribute as IStandardAttribute;
                        if (standardAttribute != null)
                        {
                            max = standardAttribute.Max;
                        }
                        else
                        {
                            // A macro target is asked for its own Max, which repeats this lookup
                            // one level further down the chain.
                            IMacroAttribute macroAttribute = attribute as IMacroAttribute;

                            if (macroAttribute != null)
                            {
                                max = macroAttribute.Max;
                            }
                        }
                    }
                }

                return max;
            }
        }

        public float Min
        {
            get
            {
                // Mirrors Max, with float.MinValue as the fallback.
                float min = float.MinValue;

                if (AttributeType == eAttributeType.Configuration ||
                    AttributeType == eAttributeType.Standard)
                {
                    if (AttributeType == eAttributeType.Configuration ||
                        AttributeType == eAttributeType.Standard)
                    {
                        if (this.Targets != null && this.Targets.Count > 0)
                        {
                            IAttribute attribute = this.Targets[0] as IAttribute;

                            IStandardAttribute standardAttribute = attribute as IStandardAttribute;
                            if (standardAttribute != null)
                            {
                                min = standardAttribute.Min;
                            }
                            else
                            {
                                IMacroAttribute macroAttribute = attribute as IMacroAttribute;

                                if (macroAttribute != null)
                                {
                                    min = macroAttribute.Min;
                                }
                            }
                        }
                    }
                }

                return min;

            }
        }

        public eHwAttributeType HwAttributeType
        {
            get
            {
                eHwAttributeType eHwAttrType = eHwAttributeType.None;

                if (AttributeType == eAttributeType.DeviceDependent &&
                    this.Targets != null && this.Targets.Count > 0)
                {
                    IAttribute attribute = this.Targets[0] as IAttribute;

                    HWAttribute hwAttribute = attribute as HWAttribute;

                    if (hwAttribute != null)
                    {
                        // The target's container is expected to be an HWObject, because its signal
                        // type and direction decide the result below.
                        HWObject hwObject = ((IObjectItem)attribute).ContainerObject as HWObject;

                        // Channel is tested before sensor setup, so a tag containing both words is
                        // treated as a channel.
                        if (hwAttribute.IsChannel)
                        {
                            // Only digital and analog signals are mapped, and any other signal
                            // type leaves None. For example, an analog channel on an
                            // input-direction object gives AIChannel, and on any other direction
                            // AOChannel.
                            switch (hwObject.SupportedSignal)
                            {
                                case (eChannelType.DigitalType):
                                    eHwAttrType = hwObject.Direction == JALBERIO.Common.Items.eDirection.Input ?
                                       eHwAttributeType.DIChannel :
                                       eHwAttributeType.DOChannel;
                                    break;
                                case (eChannelType.AnalogType):
                                    eHwAttrType = hwObject.Direction == JALBERIO.Common.Items.eDirection.Input ?
                                       eHwAttributeType.AIChannel :
                                       eHwAttributeType.AOChannel;
                                    break;
                            }

                        }
                        else if (hwAttribute.IsSensorSetup)
                        {
                            // Sensor setup ignores the signal type: input direction gives AISetup,
                            // and every other direction gives AOSetup.
                            eHwAttrType = hwObject.Direction == JALBERIO.Common.Items.eDirection.Input ?
                               eHwAttributeType.AISetup :
                               eHwAttributeType.AOSetup;
                        }
                    }
                    else
                    {
                        // A macro target delegates further, so a chain of macros resolves to the
                        // hardware attribute at the end of the first-target chain.
                        IMacroAttribute macroAttribute = attribute as IMacroAttribute;
                        if (macroAttribute != null)
                        {
                            eHwAttrType = macroAttribute.HwAttributeType;
                        }
                    }
                }

                return eHwAttrType;
            }
        }

        #endregion

        #region IAttribute Members

        public override JALBERIO.Common.Objects.eAttributeType AttributeType
        {
            get
            {
                // A macro with no targets reports NotAttribute, which also makes Min, Max and
                // HwAttributeType fall back to their defaults.
                eAttributeType eType = eAttributeType.NotAttribute;
                if (this.Targets != null && this.Targets.Count > 0)
                {
                    eType = ((IAttribute)this.Targets[0]).AttributeType;
                }
                return eType;
            }
        }

        public override JALBERIO.Common.Types.IValue DefaultValue
        {
            get
            {
                IValue value = null;

                if (this.Targets != null && this.Targets.Count > 0)
                {
                    value = ((IAttribute)this.Targets[0]).DefaultValue;
                }
                return value;
            }
        }

        #endregion

        #region IItem Members

        public override IValue Value
        {
            get
            {
                // The read comes from the first target only; with no targets the value is null.
                IValue value = null;

                if (this.Targets != null && this.Targets.Count > 0)
                {
                    value = ((IAttribute)this.Targets[0]).Value;
                }
                return value;
            }
            set
            {
                // The write goes to each target in order, so all targets are given the same value.
                if (this.Targets != null)
                {
                    foreach (IAttribute attribute in this.Targets)
                    {
                        attribute.Value = value;
                    }
                }
            }
        }

        public override JALBERIO.Common.Types.IType Type
        {
            get
            {
                IType type = null;

                if (this.Targets != null && this.Targets.Count > 0)
                {
                    type = ((IAttribute)this.Targets[0]).Type;
                }
                return type;
            }
            set
            {
                if (this.Targets != null)
                {
                    foreach (IAttribute attribute in this.Targets)
                    {
                        attribute.Type = value;
                    }
                }
            }
        }

        public override void SetValue(string value)
        {
            if (this.Targets != null)
            {
                // Here each target is cast to Attribute rather than IAttribute, so a target of
                // another type throws InvalidCastException.
                foreach (Attribute attribute in this.Targets)
                {
                    attribute.SetValue(value);
                }
            }
        }

        #endregion
    }
}
