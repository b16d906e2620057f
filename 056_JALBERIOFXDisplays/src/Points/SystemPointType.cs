using System;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// Point type for system items
    /// </summary>
    [Serializable()]
    public class SystemPointType : PointType, ISystemPointType
    {
        /// <summary>
        /// Member for the collection of available systems
        /// </summary>
        private ObservableSet<ISystem> _systems = null;

        /// <summary>
        /// Constructs a system point type suppiling the known informations
        /// </summary>
        /// <param name="id">Id of the system point type</param>
        /// <param name="name">Name of the system point type</param>
        /// <param name="systems">Collection of imported systems</param>
        /// <param name="FirmwareCode">Firmware Code of the Point type</param>
        internal SystemPointType(int id, string name, int FirmwareCode, ObservableSet<ISystem> systems): base(id, name, FirmwareCode) 
        {
            // Kept by reference. A null set makes AvailableSystems null and makes GetSytem throw.
            _systems = systems;
        }

        #region ISystemPointType Members
        /// <summary>
        /// Gets the set of available system items for this point type.
        /// </summary>
        public ObservableSet<ISystem> AvailableSystems
        {
            get 
            { 
                return _systems; 
            }
        }
        /// <summary>
        /// Gets a system item from its id
        /// </summary>
        /// <param name="id">id of the system item</param>
        /// <returns>an object of type ISystem or null if no system items with the request id were found</returns>
        internal ISystem GetSytem(int id)
        {
            // Returns the first system item with this id, or null when none matches.
            return _systems.Find(delegate(ISystem sys) { return sys.Id == id; });
        }

        #endregion
    }
}
