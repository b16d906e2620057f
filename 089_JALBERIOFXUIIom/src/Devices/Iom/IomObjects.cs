using System.Collections.Generic;

namespace JALBERIO.FX.Devices.Iom
{
    /// <summary>
    /// The channels of one kind of an IOM (a node of the IOM grid).
    /// </summary>
    public class IomObjects
    {
        private ObjectTypeName m_eTypeId;
        private List<IomPoint> m_oPoints = new List<IomPoint>();

        public IomObjects(ObjectTypeName eTypeId)
        {
            m_eTypeId = eTypeId;
        }

        public ObjectTypeName TypeId
        {
            get { return m_eTypeId; }
        }

        public List<IomPoint> Points
        {
            get { return m_oPoints; }
        }
    }
}
