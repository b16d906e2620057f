namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Interface that defines a FieldItem which can be part of a StructItem
    /// </summary>
    public interface IFieldItem : IItem
    {
        /// <summary>
        /// True when the field has no sub-fields.
        /// </summary>
        bool IsLeaf { get; }

        /// <summary>
        /// Index of this field in the parent's field list
        /// </summary>
        int Index { get; set; }

        /// <summary>
        /// The parent struct item that contains this field item
        /// </summary>
        IStructItem Parent { get; set; }

        /// <summary>
        /// The offset position of this field in the contained structure
        /// </summary>
        short Offset{ get; }
    }
}
