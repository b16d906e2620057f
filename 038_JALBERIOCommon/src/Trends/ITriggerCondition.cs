/*
 * Describes a trigger condition on a linked item, held both as a key and as an object, with a
 * value readable as a byte or a string.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Trends
{
    public enum eTriggerConditionType
    {
        /// <summary>
        /// Each operator carries its symbol through EnumAttribute. DifferentTrue has no attribute.
        /// </summary>
        [EnumAttribute("<>")]
        Different = 0, //protocol specific enumeration!!!!!!!!!!!!!!
        [EnumAttribute("=")]
        Equal,
        [EnumAttribute(">")]
        High,
        [EnumAttribute("<")]
        Low,

        // Members the callers use under these names.
        DifferentTrue = 4,
    }

    public interface ITriggerCondition
    {
        eTriggerConditionType TriggerConditionType { get; set; }
        byte ValueAsByte { get; }
        string ValueAsString { get; }
        string LinkedItemKey { get; set; }
        IApplicationItem LinkedItem { get; set; }
    }
}
