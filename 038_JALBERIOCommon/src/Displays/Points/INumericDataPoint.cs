/*
 * Describes a numeric data point tied to an application item. It carries a settable data size with
 * read-only maxima for size and decimals, and a set of numeric representations. It also holds
 * read-only and password settings, and whether invalid values are sent and how they are labelled.
 * Callers ask the point for its units of measure for a measure system and display, and for
 * validity bounds per unit. They also ask for a representation by Primary or Secondary, and for
 * conversion of a value between two base units.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Types;

using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.Common.Displays.Points
{
    public interface INumericDataPoint : IDataPoint, IControlApplicationItem
    {
        bool SendInvalid { get; set; }
        string InvalidLabel { get; set; }

        int DataSize { get; set; }
        int MaxDecimals { get; }
        int MaxDataSize { get; }

        ObservableSet<INumericRepresentation> Representations { get; set; }

        bool ReadOnly { get; set; }
        
        ILevel PasswordLevel { get; set; }
        
        List<ISystemUoM> GetUoMs(eMeasureSystem sys, IDisplay display);
        /// <summary>
        /// The bounds take a unit, so one point can report different limits for each unit that
        /// GetUoMs returns.
        /// </summary>
        double GetValidityRangeMax(ISystemUoM unit);
        double GetValidityRangeMin(ISystemUoM unit);

        INumericRepresentation GetRepresentation(NumericRepresentations representation);

        double ConvertValue(double originalvalue, IBaseUnit startingUom, IBaseUnit endingUom);

        /// <summary>
        /// Convert value from startingUom to endingUom according to new data object characteristics
        /// </summary>
        /// <param name="originalvalue"></param>
        /// <param name="startingUom"></param>
        /// <param name="endingUom"></param>
        /// <param name="dataSize"> new data size</param>
        /// <param name="decimals"> new decimals size</param>
        /// <returns></returns>
        double ConvertValue(double originalvalue, IBaseUnit startingUom, IBaseUnit endingUom, Int32 dataSize, Int32 decimals);
    }
}
