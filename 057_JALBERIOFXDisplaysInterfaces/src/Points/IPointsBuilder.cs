using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.FX.Displays.Interfaces.Pages;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
	/// Enum for indicating all posible error types created with a point creation operation.
	/// </summary>
	[System.FlagsAttribute]
	public enum PointCreationErrors
	{
		/// <summary>
		/// This enum has the Flags attribute, so one creation call can report several errors OR-ed
		/// together. For example, ExceedingN1Limits | OvelappingPoints is 0x0081. NoErrors is zero,
		/// so test for a single error with a mask or HasFlag rather than equality.
		/// </summary>
		NoErrors = 0,
        ExceedingN1Limits = 0x0001,
		ExceedingN2Limits = 0x0002,
        ExceedingN4Limits = 0x0004,
		ExceedingFloatLimits = 0x0008,
        ExceedingLogicLimits = 0x0010,
		ExceedingNumberOfPointsOnPage = 0x0020,
		ExceedingPageRowLimits = 0x0040,
		OvelappingPoints = 0x0080,
		/// <summary>
		/// Each error takes its own bit so that combinations stay distinguishable. The next unused
		/// bit is 0x0200, and reusing a bit would merge two errors into one.
		/// </summary>
		UnsupportedSNVT = 0x0100,
	}

    /// <summary>
    /// Interface for an IPoint builder...since this interfacer can not be instantiated by
    /// design, each display will have an internal implementation accessed through a 
    /// static factory class, the wa of acceeding the builder.
    /// </summary>
    public interface IPointsBuilder : IBuilder
    {
        /// <summary>
        /// Creates an IPoint from a Datapoint.
        /// </summary>
        /// <param name="pointLocation"></param>
        /// <param name="obj"></param>
        /// <returns></returns>
        IPoint CreatePoint(Location pointLocation, object obj);
        /// <summary>
        /// Creates a DataPoint of according to each type.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        IDataPoint CreateDataPoint(object obj);
        /// <summary>
        /// Creates an IPoint of a specified type.
        /// </summary>
        /// <param name="pointLocation"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        IPoint CreatePoint(Location pointLocation, PointTypeEnum type);
        /// <summary>
        /// Creates a IList of IPoint from a list of objects.
        /// </summary>
        /// <param name="pointLocation"></param>
        /// <param name="automaticFitting">Indicates whether an error throwed when a point limit was
        /// reached (row limits on the left side of the canvas) , or as chooses the closest possible
        /// available position. -8 points are supported per row-</param>
        /// <param name="items"></param>
        /// <param name="page"></param>
        /// <param name="errors"></param>
        /// <param name="errorItems"></param>
        /// <returns></returns>
        IList<IPoint> CreatePoints(Location pointLocation, bool automaticFitting, IList<IApplicationItem> items, IPage page, out PointCreationErrors errors, out IList<IApplicationItem> errorItems);
    }
}
