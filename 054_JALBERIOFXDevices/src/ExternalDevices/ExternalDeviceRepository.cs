/*
 * Models external device categories and types and keeps them in one process-wide repository keyed
 * by id. Each type carries a category, a description and a MappedChannelInfo giving channel
 * direction, type, circuit types and min/max channel count. Analog types add a firmware id, and
 * analog inputs also add measured quantities and an input function. The repository is filled
 * through the internal Add methods and emptied by ClearAll. Lookups go by id or, for analog types,
 * by firmware id and direction.
 */
using System;
using System.Collections.Generic;
using element = System.Xml.XmlElement;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Devices.ExternalDevices
{
    /// <summary>
    /// Base external device type whose fields are set once in the constructor; ToString shows only
    /// the description.
    /// </summary>
    [Serializable]
    class ExternalDeviceType : IExternalDeviceType
    {
        private int m_Id;
        private IExternalDeviceCategory m_Category;
        private string m_Description;
        private IMappedChannelInfo m_MappedChannelInfos;

        public ExternalDeviceType(int id, IExternalDeviceCategory category, string description, IMappedChannelInfo mappedChInfos)
        {
            m_Id = id;
            m_Category = category;
            m_Description = description;
            m_MappedChannelInfos = mappedChInfos;
        }

        #region IExternalDeviceType Members

        public IExternalDeviceCategory Category
        {
            get { return m_Category; }
        }

        public string Description
        {
            get { return m_Description; }
        }

        public int Id
        {
            get { return m_Id; }
        }

        public IMappedChannelInfo MappedChannelInfo
        {
            get { return m_MappedChannelInfos; }
        }

        #endregion

        public override string ToString()
        {
            return m_Description;
        }
    }

    /// <summary>
    /// Adds the firmware-side id that GetExternalDeviceTypeByFwId matches on; two analog types are
    /// equal when their FwId values match.
    /// </summary>
    [Serializable]
    class AnalogExternalDeviceType : ExternalDeviceType, IAnalogExternalDeviceType
    {
        private int m_FwId;
        public AnalogExternalDeviceType(int id, int fwId, IExternalDeviceCategory category, string description, IMappedChannelInfo mappedChInfos)
            : base(id, category, description, mappedChInfos)
        {
            m_FwId = fwId;
        }
        #region IAnalogExternalDeviceType Members

        public int FwId
        {
            get { return m_FwId; }
        }

        #endregion

        #region /* overrides */

        /// <summary>
        /// Determines whether the specified Object is equal to the current Object
        /// </summary>
        /// <param name="obj"> The Object to compare with the current Object. </param>
        /// <returns> true if the specified Object is equal to the current Object otherwise, false. </returns>
        public override bool Equals(object obj)
        {
            // Equality looks only at m_FwId and ignores Id, category, description and channel
            // direction, so two analog types with FwId 5 and different Id values compare equal. A
            // null or non-analog argument gives false.
            bool bRetVal = false;

            AnalogExternalDeviceType aAdapTemp = obj as AnalogExternalDeviceType;

            if (null != aAdapTemp)
            {
                bRetVal = (this.m_FwId.Equals(aAdapTemp.m_FwId));
            }
            return bRetVal;
        }

        #endregion
    }

    /// <summary>
    /// Analog type that also stores the quantities it measures and its input function, both kept as
    /// given.
    /// </summary>
    [Serializable]
    class AnalogInputExternalDeviceType : AnalogExternalDeviceType 
        , IAnalogInputExternalDeviceType
    {
        private IEnumerable<IQuantity>m_Quantities;
        private eExternalInputType m_InputFunction;

        public AnalogInputExternalDeviceType(int id, int fwId, IExternalDeviceCategory category, string description, IMappedChannelInfo mappedChInfos,
           IEnumerable<IQuantity> quantities, eExternalInputType inputFunction)
            : base(id, fwId, category, description,mappedChInfos)
        {
            this.m_Quantities = quantities;
            this.m_InputFunction = inputFunction;
        }

        #region IAnalogInputExternalDeviceType Members

        public IEnumerable<IQuantity> MeasuredQuantities
        {
            get { return m_Quantities; }
        }

        public eExternalInputType InputFunction
        {
            get { return m_InputFunction; }
        }

        #endregion
    }

    /// <summary>
    /// Category record holding an id and a description that are set once.
    /// </summary>
    [Serializable]
    class ExternalDeviceCategory : IExternalDeviceCategory
    {
        private int m_Id;
        private string m_description;
        public ExternalDeviceCategory(int id, string description)
        {
            m_Id = id;
            m_description = description;
        }
        #region IExternalDeviceCategory Members

        public string Description
        {
            get { return m_description; }
        }

        public int Id
        {
            get { return m_Id; }
        }

        #endregion
    }

    public class ExternalDeviceRepository : IExternalDeviceRepository
    {
        /// <summary>
        /// One shared instance is returned by both GetInstance and CreateInstance. FreeInstance
        /// drops it, so the next call builds a new, empty repository.
        /// </summary>
        private static IExternalDeviceRepository _theInstance;

        Dictionary<int, IExternalDeviceCategory> m_Categories;
        Dictionary<int, IExternalDeviceType> m_DeviceTypes;

        private ExternalDeviceRepository()
        {
            m_Categories = new Dictionary<int, IExternalDeviceCategory>();
            m_DeviceTypes = new Dictionary<int, IExternalDeviceType>();
        }

        /// <summary>
        /// Creates the instance lazily on the first call; CreateInstance works the same way.
        /// </summary>
        public static IExternalDeviceRepository GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new ExternalDeviceRepository();
            }

            return _theInstance;
        }

        public static IExternalDeviceRepository CreateInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new ExternalDeviceRepository();
            }

            return _theInstance;
        }

        public static void FreeInstance()
        {
            _theInstance = null;
        }

        #region IExternalDeviceRepository Members

        public IExternalDeviceCategory GetExternalDeviceCategory(int id)
        {
            IExternalDeviceCategory cat;
            // TryGetValue leaves cat null when the id is unknown, so callers get null rather than
            // an exception.
            m_Categories.TryGetValue(id, out cat);
            return (cat);
        }

        public IExternalDeviceType GetExternalDeviceType(int id)
        {
            IExternalDeviceType type;
            m_DeviceTypes.TryGetValue(id, out type);
            return type;
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceCategory> ExternalDeviceCategories
        {
            get
            {
                // Every read builds a new wrapper over the dictionary values, in dictionary
                // enumeration order.
                return new JALBERIO.Utilities.Collections.Generics.ReadOnlyList<IExternalDeviceCategory>(m_Categories.Values);
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceType> ExternalDeviceTypes
        {
            get
            {
                return new JALBERIO.Utilities.Collections.Generics.ReadOnlyList<IExternalDeviceType>(m_DeviceTypes.Values);
            }
        }

        #endregion

        /// <summary>
        /// Scans all types in dictionary order and returns the first analog type whose FwId and
        /// MappedChannelInfo.Direction both match, or null if none does. Non-analog types are
        /// skipped, and an analog type with a null MappedChannelInfo throws NullReferenceException.
        /// For example, two types sharing FwId 5 are told apart only by direction.
        /// </summary>
        internal IExternalDeviceType GetExternalDeviceTypeByFwId(eChannelDirection direction , int fwId)
        {
            IAnalogExternalDeviceType temp = null;
            IAnalogExternalDeviceType found = null;
            foreach ( IExternalDeviceType t in m_DeviceTypes.Values)
            {
                temp = t as IAnalogExternalDeviceType;
                if (null != temp && temp.FwId == fwId && temp.MappedChannelInfo.Direction == direction)
                {
                    found = temp;
                    break;
                }
            }

            return found;
        }

        internal void AddExternalDeviceType(IExternalDeviceType devType)
        {
            // Dictionary.Add throws ArgumentException when the id is already present, so each id
            // can be added once until ClearAll.
            m_DeviceTypes.Add(devType.Id, devType);
        }

        internal void AddExternalDeviceCategory(IExternalDeviceCategory devCat)
        {
            m_Categories.Add(devCat.Id, devCat);
        }

        /// <summary>
        /// Empties both maps but keeps the same instance, unlike FreeInstance.
        /// </summary>
        internal void ClearAll()
        {
            m_DeviceTypes.Clear();
            m_Categories.Clear();
        }
    }

    /// <summary>
    /// Channel mapping for a type. The constructor takes min before max and stores both as given,
    /// with no check that min is not above max.
    /// </summary>
    [Serializable]
    class MappedChannelInfos : IMappedChannelInfo
    {
        private IEnumerable<eCircuitType> m_CircuiteTypes;
        private eChannelDirection m_Diretion;
        private eChannelType m_ChannelType;
        private int m_Max;
        private int m_Min;

        public MappedChannelInfos(IEnumerable<eCircuitType> circuitTypes, eChannelDirection direction,
            eChannelType type, int min, int max)
        {
            m_CircuiteTypes = circuitTypes;
            m_Diretion = direction;
            m_ChannelType = type;
            m_Max = max;
            m_Min = min;
        }

        #region IMappedChannelInfo Members

        public IEnumerable<eCircuitType> CircuitTypes
        {
            get { return m_CircuiteTypes; }
        }

        public eChannelDirection Direction
        {
            get { return m_Diretion; }
        }

        public int MinNumCh
        {
            get { return m_Min; }
        }

        public int MaxNumCh
        {
            get { return m_Max; }
        }

        public eChannelType Type
        {
            get { return m_ChannelType ; }
        }

        #endregion
    }
}
