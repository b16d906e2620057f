using System;
using System.Collections.Generic;
using JALBERIO.Common.Collections;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Displays.Interfaces.Accounts;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// Numeric point type id.
    /// </summary>
    public enum PointTypeEnum
    {
        /// <summary>
        /// Each member has an explicit value that serves as the point type id returned by
        /// IPointType.Id. Changing a number changes which type an existing id maps to.
        /// </summary>
        System = 0,
        Preference = 1,
        /// <summary>
        /// N1, N2 and N4 do not take their digit as their value. N4 is 6 because Float already
        /// holds 4.
        /// </summary>
        N1 = 2,
        N2 = 3,
        Float = 4,
        Enum = 5,
        N4 = 6,
        Text = 7,
        Date = 8,
        Time = 9,
        /// <summary>
        /// Alarm (11) is listed before Menu (10). The explicit values, not the order of
        /// declaration, define the ids, so keep each number when moving lines.
        /// </summary>
        Alarm = 11,
        Menu = 10,
        /// <summary>
        /// Scheduler kinds are point types too: IApplicationScheduler.Type is an IPointType, so
        /// these ids identify schedulers as well as points.
        /// </summary>
        WeekScheduler = 12,
        ExceptionDay = 13,
        OnOffScheduler = 14,
        /// <summary>
        /// String holds 15, the highest value here. A new type needs a value no other member uses,
        /// since duplicate values would make two names share one id.
        /// </summary>
        String = 15,
    }

    /// <summary>
    /// Interface for all the numeric datapoint types.
    /// </summary>
    public interface INumericDataPoint : IDataPoint, IControlApplicationItem, IApplicationRelatedItem
    {
        /// <summary>
        /// Represents the checkbox state indicating whether invalid values will be send by the HHU
        /// over the net.
        /// </summary>
        bool SendInvalid { get; set; }
        /// <summary>
        /// Represents the label shown in the invalid checkbox.
        /// </summary>
        string InvalidLabel { get; set; }
        /// <summary>
        /// Indicates the configurable datasize of the datapoint.
        /// </summary>
        int DataSize { get; set; }
        /// <summary>
        /// Maximum number of decimals to show (insted of using FloatValue it's used to store the
        /// number of decimals to show).
        /// </summary>
        int MaxDecimals { get; }
        /// <summary>
        /// Maximum data size that the datapoint can show. -if supported-
        /// </summary>
        int MaxDataSize { get; }
        /// <summary>
        /// Set of alternate representations for the datapoint (primary, secondary, etc).
        /// </summary>
        GenericSet<INumericRepresentation> Representations { get; set; }

        /// <summary>
        /// Determines whether the DataPoint is Read Only or not
        /// </summary>
        bool ReadOnly { get; set; }

        /// <summary>
        /// Determines the password level for displaying DataPoint
        /// </summary>
        ILevel PasswordLevel { get; set; }

        /// <summary>
        /// Returns the collection of available alternate representations filtered by unit and if it's selected or not.
        /// </summary>
        /// <param name="sys"></param>
        /// <param name="display"></param>
        /// <returns></returns>
        List<ISystemUoM> GetUoMs(MeasureSystem sys, IDisplay display);
        /// <summary>
        /// Returns validity max range.
        /// </summary>
        /// <param name="unit"></param>
        /// <returns></returns>
        double GetValidityRangeMax(ISystemUoM unit);
        /// <summary>
        /// Returns validity min range.
        /// </summary>
        /// <param name="unit"></param>
        /// <returns></returns>
        double GetValidityRangeMin(ISystemUoM unit);
        /// <summary>
        /// Returns the alternate representation for the datapoint.
        /// </summary>
        /// <param name="representation"></param>
        /// <returns></returns>
        INumericRepresentation GetRepresentation(NumericRepresentations representation);
        /// <summary>
        /// Converts a double to the current unit, number of decimals and datasize.
        /// </summary>
        /// <param name="originalvalue"></param>
        /// <param name="startingUom"></param>
        /// <param name="endingUom"></param>
        /// <returns></returns>
        double ConvertValue(double originalvalue, IBaseUnit startingUom, IBaseUnit endingUom);
        /// <summary>
        /// Converts a double to the current unit, number of decimals and datasize.
        /// </summary>
        /// <param name="originalvalue"></param>
        /// <param name="startingUom"></param>
        /// <param name="endingUom"></param>
        /// <param name="dataSize"></param>
        /// <param name="decimals"></param>
        /// <returns></returns>
        double ConvertValue(double originalvalue, IBaseUnit startingUom, IBaseUnit endingUom, int dataSize, int decimals);
    }

	/// <summary>
	/// Numeric representations types for the alternate representation.
	/// </summary>
    public enum NumericRepresentations
	{
		/// <summary>
		/// GetRepresentation selects an alternate representation by this value. Primary is 0, which
		/// is also the default of an uninitialised NumericRepresentations field.
		/// </summary>
		Primary=0,
		Secondary=1
	}

    /// <summary>
    /// Interface for the alternate representations.
    /// </summary>
    public interface INumericRepresentation : ICloneable
	{
		/// <summary>
		/// Metric or english system
		/// </summary>
		MeasureSystem UoMSystem { get; set; }
        /// <summary>
        /// Conversion function.
        /// </summary>
        ISystemUoM ConversionFunction { get; set; }
		/// <summary>
		/// Number of decimals.
		/// </summary>
		int DecimalDigits { get; set; }
		/// <summary>
		/// Maximum Limit
		/// </summary>
		double Max { get; set; }
		/// <summary>
		/// Minimum Limit
		/// </summary>
		double Min { get; set; }
		/// <summary>
		/// Representation unit symbol.
		/// </summary>
		string UoMLabel { get; set; }
		/// <summary>
		/// Particular alternate representation selected or not.
		/// </summary>
		bool IsSelected { get; set; }
    }
}
