using System;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// Represent an enabled statute for an Enum IDataPoint.
    /// </summary>
    public interface IEnumStatus :  ICloneable, IState
    {
        /// <summary>
        /// Name is the displayed text of this status.
        /// </summary>
        bool IsSelected { get; set; }
        
        string Name { get; set; }
    }
}
