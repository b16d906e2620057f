using System;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Enum type correspondent to the different type of object that could be represented in a string
    /// </summary>
    public enum StringSourceType
    {
        /// <summary>
        /// Values 0, 1 and 2 in this order.
        /// </summary>
        Parameter,      //parameters
        Contact,        //application contacts
        ContactProperty //DATE or TIME on application contacts
    }
}
