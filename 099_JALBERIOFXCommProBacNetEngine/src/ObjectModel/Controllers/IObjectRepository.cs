using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers
{
    /// <summary>
    /// Objects are reachable by position, through Object(index) below Count(), or by object id; the
    /// index and the id are different keys.
    /// </summary>
    public interface IObjectRepository
    {
        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <returns>object count</returns>
        int Count();

        /// <summary>
        /// Gets the object at the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>an object in the list</returns>
        ICommProObject Object(int index);

        /// <summary>
        /// Gets the object with the specified id.
        /// </summary>
        /// <param name="objId">Id of the object.</param>
        /// <returns>the object with the specified id</returns>
        ICommProObject GetObjectById(int objId);

        /// <summary>
        /// Returns every object of the given BACnet type as a list.
        /// </summary>
        List<ICommProObject> GetObjectsByType(eBACnetObjectTypes type);
    }
}
