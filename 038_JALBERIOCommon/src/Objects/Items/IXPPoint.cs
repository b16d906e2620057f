using System;
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Objects.Items
{
    /// <summary>
    /// Shared shape of an expansion point: name, direction, channel type and attributes.
    /// </summary>
    public interface IXPPoint
    {
        string Name
        {
            get;
        }

        eDirection Direction
        {
            get;
        }

        eChannelType PointType
        {
            get;
        }

        IReadOnlyList<IStandardAttribute> PointAttributes
        {
            get;
        }

        /// <summary>
        /// Looks up one attribute by key from PointAttributes.
        /// </summary>
        IStandardAttribute GetPointAttribute(eXPPointAttribute attType);
    }

    /// <summary>
    /// Keys for point attributes; Unknown is 0 because it comes first.
    /// </summary>
    public enum eXPPointAttribute
    {
        Unknown,
        SensorType,
        Suppression,
        Range,
        Alarm,
        Square_root,
        Unit_of_measure,
        High_Range,
        Low_Range,
        High_Alarm_Limit,
        Low_Alarm_Limit,
        Diff_Alarm_Limit,
        Filter_Constant,
        ContactType,
        Prescaler,
        Type
    }
}
