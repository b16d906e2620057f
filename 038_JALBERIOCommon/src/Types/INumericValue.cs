/*
 * A numeric value with separate internal and presentation numbers, a settable measure system and
 * its unit.
 */
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types
{
    public interface INumericValue : IValue, IStringConvertable
    {
        double InternalValue { get; }
        double PresentationValue { get; }

        eMeasureSystem System { get; set; }

        IBaseUnit Unit { get; }
        double ToNumeric();

    }
}
