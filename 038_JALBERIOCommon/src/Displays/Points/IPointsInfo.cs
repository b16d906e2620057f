using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Device limits that point creation must respect.
    /// </summary>
    public interface IPointsInfo
    {
        #region Maximum points
        /// <summary>
        /// Max N1 Points
        /// </summary>
        int MaxN1Points { get; }

        /// <summary>
        /// Max N2 Points
        /// </summary>
        int MaxN2Points { get; }

        /// <summary>
        /// Max N4 Points
        /// </summary>
        int MaxN4Points { get; }

        /// <summary>
        /// Max Float Points
        /// </summary>
        int MaxFloatPoints { get; }

        /// <summary>
        /// Max Logic Points
        /// </summary>
        int MaxLogicPoints { get; }
        #endregion

        /// <summary>
        /// Max Point data size
        /// </summary>
        int MaxDatasize { get; }

        /// <summary>
        /// Max Point value length
        /// </summary>
        int MaxValueLength { get; }

        /// <summary>
        /// Max Scheduler length
        /// </summary>
        int MaxSchedulersLength { get; }

        /// <summary>
        /// Max Point length
        /// </summary>
        int MaxPointLength { get; }

        /// <summary>
        /// Max decimal points for float points
        /// </summary>
        int MaxDecimalPoints { get; }

        /// <summary>
        /// Gets the collection of the supported PointTypes
        /// </summary>
        ObservableSet<IPointType> SupportedPointTypes { get; }

        /// <summary>
        /// Gets the collection of the supported unit of measures
        /// </summary>
        ObservableSet<eMeasureSystem> SupportedUoMSystems { get; }

        /// <summary>
        /// Retrieve the type info for the given point type
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        IPointType GetPointType(PointTypeEnum type);

        /// <summary>
        /// CanEditUoMLabel
        /// </summary>
        bool CanEditUoMLabel { get; }
    }
}
