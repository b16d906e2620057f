/*
 * Creates a value editor for an item in a given measure system.
 */
using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Items
{
    public interface IEditorfactory
    {
        IItemEditor CreateEditor(eMeasureSystem unitSystem, IItem item);
    }
}
