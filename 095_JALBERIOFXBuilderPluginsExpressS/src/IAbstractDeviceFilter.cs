using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// Exposes a filter to select a list of devices according to a certain logic 
    /// </summary>
    public interface IAbstractDeviceFilter
    {
        /// <summary>
        /// This method applies the filter into a given list of devices and their associated IoM
        /// </summary>
        /// <param name="inputList">A list of couples device-IoM</param>
        /// <param name="oApplication">The current application</param>
        /// <returns>A filtered list</returns>
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> ExecuteFiltering(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> inputList, IApplication oApplication);

        /// <summary>
        /// This method returns a list of devices that didn't pass the filtering process and the relative reason
        /// </summary>
        /// <returns>A list containing the devices the were excluded by the filtering process</returns>
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExclusionInfo> GetExclusionList();
    }
}
