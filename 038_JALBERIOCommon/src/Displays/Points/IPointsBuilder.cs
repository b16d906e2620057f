using System;
using System.Collections.Generic;
using System.Linq;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Builds points and data points for display pages.
    /// </summary>
    public interface IPointsBuilder : IBuilder
    {
        /// <summary>
        /// Create a point containing the passed data point in the passed location
        /// </summary>
        /// <param name="pointLocation">The location where the 2D onject will be created</param>
        /// <param name="obj">The object the Point is created from</param>
        /// <returns>The created point</returns>
        IPoint CreatePoint(Location pointLocation, object obj);

        /// <summary>
        /// Create a data point
        /// </summary>
        IDataPoint CreateDataPoint(object obj);

        /// <summary>
        /// Create a point with the default settings of the passed type 
        /// at the specified location
        /// </summary>
        /// <param name="pointLocation">The location where the 2D onject will be created</param>
        /// <param name="type">The category of the Point to be created (N1, Float etc)</param>
        /// <returns>The created point</returns>
        IPoint CreatePoint(Location pointLocation, PointTypeEnum type);

        /// <summary>
        /// Create a set of Points from the set of passed Items, 
        /// in a progressive row, starting from the position specified by the user
        /// </summary>
        /// <param name="pointLocation">Location where the starting point must be positioned</param>
        /// <param name="automaticFitting">True if the set of Points must be split automatically into several pages</param>
        /// <param name="items">Application profile Items</param>
        /// <param name="page">The page where the created points will be inserted (it's relevant only if the automatic fitting is enabled)</param>
        /// <returns></returns>
        IList<IPoint> CreatePoints(Location pointLocation, Boolean automaticFitting, IList<IApplicationItem> items, IPage page, out PointCreationErrors errors, out IList<IApplicationItem> errorItems);
    }
}
