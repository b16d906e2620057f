using System.Collections.Generic;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface for the generic numeric datapoint type.
	/// </summary>
    public interface INumericPointType : IPointType
    {
        /// <summary>
        /// All the alternate representation conversion functions supported taking into consideration 
        /// only id and decimals, other propertie sof the conversion function must be ignored
        /// at compare time.
        /// </summary>
        Dictionary<int, int> SupportedConversionFunctions { get; }
        /// <summary>
        /// Indicates is the conversion function id is supported for that datapoint type.
        /// </summary>
        /// <param name="conversionFunctId"></param>
        /// <returns></returns>
        bool IsSupported(int conversionFunctId);
    }
}
