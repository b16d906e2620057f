/*
 * A physical quantity with an ID, a name, a dimensional flag and an SI base unit.
 */
namespace JALBERIO.Common.UoM
{
    public interface IQuantity
    {
        string ID { get; }
        string Name { get; }
        bool IsDimensional { get; } 
        IPhysicalUnit SIBaseUnit { get; }
    }
}
