/*
 * Describes a numeric type by native storage, decimals, quantity, units per measure system,
 * compatible units, minimum and maximum. Values can be created from a double, an int or a string,
 * optionally tagged with a measure system, and numbers can be converted between systems.
 */
using System;
using System.Linq;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types
{
    public interface INumericType : IType
    {
        #region Properties
        eNativeType NativeType { get; }
        int Decimals { get; }
        IQuantity Quantity { get; }
        IUnits UnitsOfMeasures { get; }
        ICompatibleUnits CompatibleUnits { get; }
        INumericValue Max { get; }
        INumericValue Min { get; }

        #endregion

        #region Methods
        INumericValue CreateValue(double val);
        INumericValue CreateValue(int val);
        INumericValue CreateValue(string val);
        /// <summary>
        /// Takes an untyped object plus a measure system, unlike the sibling overloads, which take
        /// a double, an int or a string.
        /// </summary>
        INumericValue CreateValue(object parms, eMeasureSystem system);
        INumericValue CreateValue(double val, eMeasureSystem system);
        INumericValue CreateValue(int val, eMeasureSystem system);
        INumericValue CreateValue(string val, eMeasureSystem system);

        double Convert(double value, eMeasureSystem from, eMeasureSystem to);
        string GetFormatString(eMeasureSystem sys);
        #endregion

        double A_Coef { get; }
        double B_Coef { get; }
        double C_Coef { get; }
    }
}
