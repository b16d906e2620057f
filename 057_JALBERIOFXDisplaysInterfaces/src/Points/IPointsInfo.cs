using JALBERIO.Common.Collections;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// Source types for string points (parameter, contact or contact property).
    /// </summary>
    public enum StringSourceType
	{
		/// <summary>
		/// The values are explicit, so each number stays the same if the members are reordered.
		/// IStringSource.SourceType is typed as PropertyTypes, not as this enum, so the two are not
		/// interchangeable without a conversion.
		/// </summary>
		Parameter=0,
		Contact=1,
		ContactProperty=2
	}

    /// <summary>
    /// Interface for the point info my display.
    /// </summary>
    public interface IPointsInfo
    {
        /// <summary>
        /// N1 points limit.
        /// </summary>
        int MaxN1Points { get; }
        /// <summary>
        /// N2 points limit.
        /// </summary>
        int MaxN2Points { get; }
        /// <summary>
        /// N4 points limit.
        /// </summary>
        int MaxN4Points { get; }
        /// <summary>
        /// Float point limits.
        /// </summary>
        int MaxFloatPoints { get; }
        /// <summary>
        /// Logical point limit.
        /// </summary>
        int MaxLogicPoints { get; }
        /// <summary>
        /// Maximum datasize allowed for all types of datapoints.
        /// </summary>
        int MaxDatasize { get; }
        /// <summary>
        /// Maximum number of characters for string points.
        /// </summary>
        int MaxValueLength { get; }
        /// <summary>
        /// Maximum number of scheduler allowed per type for each type of scheduler (week,
        /// exception day, on/off, calendar)
        /// </summary>
        int MaxSchedulersLength { get; }
        /// <summary>
        /// Maximum number of points per page.
        /// </summary>
        int MaxPointLength { get; }
        /// <summary>
        /// Max decimal points allowes for all that supports decimals.
        /// </summary>
        int MaxDecimalPoints { get; }
        /// <summary>
        /// Collection of supported point types for each display.
        /// </summary>
        GenericSet<IPointType> SupportedPointTypes { get; }
        /// <summary>
        /// Collection of supported unit systems ofr a particular display.
        /// </summary>
        GenericSet<MeasureSystem> SupportedUoMSystems { get; }
        /// <summary>
        /// Indicates whether a particular display supports editting point UoM or not.
        /// </summary>
        bool CanEditUoMLabel { get; }

        /// <summary>
        /// Returns the IDataPointType for the specified enum value.
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        IPointType GetPointType(PointTypeEnum type);
    }
}
