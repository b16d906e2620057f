/*
 * Describes analog input external device types by their input function and the quantities they
 * measure.
 */
using System.Collections.Generic;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.Common.Devices
{
    public enum eExternalInputType
    {
        /// <summary>
        /// The first five members take 0 to 4, so the explicit values 5 and 6 stay distinct from
        /// them.
        /// </summary>
        Unknown,
        Linear,
        SQRT,
        Suppression,
        Resistive,

        // Members the callers use under these names.
        eUndefined = 5,
        eSquareRoot = 6,
    }

    public interface IAnalogInputExternalDeviceType : IAnalogExternalDeviceType, IExternalDeviceType
    {
        eExternalInputType InputFunction { get; }
        IEnumerable<IQuantity> MeasuredQuantities { get; }
    }
}
