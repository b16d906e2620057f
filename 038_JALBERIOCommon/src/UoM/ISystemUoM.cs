/*
 * Ties one unit to a measure system, with its numeric variable type, decimals and unit ID, and its
 * invalid, calculated invalid, default, minimum and maximum values.
 */
using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;


namespace JALBERIO.Common.UoM
{
     public interface ISystemUoM
    {
        double CalculatedInvalid { get; }
        double Invalid { get; }
        double Defaut { get; }
        double Min { get; }
        double Max { get; }

        eMeasureSystem System { get; }

        IBaseUnit Unit { get; }

        INumericType VariableType { get; }

        int Decimals { get; }
        int UnitID { get; }
    }

}
