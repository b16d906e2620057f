/*
 * A unit with A, B and C coefficients and conversions to and from its SI base unit.
 */
namespace JALBERIO.Common.UoM
{
    public interface IPhysicalUnit : IBaseUnit
    {
        double A { get; }
        double B { get; }
        double C { get; }

        IPhysicalUnit SIBaseUnit { get; }

        double ConvertToBaseSIUnit(double value);
        double ConvertFromBaseSIUnit(double value);
     }
}
