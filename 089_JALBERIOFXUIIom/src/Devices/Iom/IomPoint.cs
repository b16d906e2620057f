using System.Collections.Generic;

namespace JALBERIO.FX.Devices.Iom
{
    /// <summary>
    /// A channel of an IOM and the object the application runs on it (SwID, for example
    /// O_iom_ai_id on channel 3). Value is the index of the chosen entry of SetOfValues ("Use As").
    /// </summary>
    public class IomPoint
    {
        private string m_strKey;
        private string m_strName;
        private string m_strSwId;
        private string m_strChannel;
        private string m_strExtendedKey;
        private ObjectType m_eObjectTypeId = ObjectType.None;
        private ObjectTypeName m_eObjectTypeName;
        private bool m_bIsSelected;
        private int m_nValue;
        private bool m_bLinked = true;
        private bool m_bIsOnCanvas = true;
        private bool m_bIsDisplayable = true;
        private List<IomPointValueOfSet> m_oSetOfValues = null;

        public IomPoint(string strKey, string strSwId, string strChannel, string strExtendedKey)
        {
            m_strKey = strKey;
            m_strSwId = strSwId;
            m_strChannel = strChannel;
            m_strExtendedKey = strExtendedKey;
            m_strName = strSwId + strChannel;
            m_bIsSelected = true;
        }

        public string Key
        {
            get { return m_strKey; }
        }

        public string Name
        {
            get { return m_strName; }
            set { m_strName = value; }
        }

        public string SwId
        {
            get { return m_strSwId; }
        }

        public string Channel
        {
            get { return m_strChannel; }
        }

        public string ExtendedKey
        {
            get { return m_strExtendedKey; }
        }

        public ObjectType ObjectTypeId
        {
            get { return m_eObjectTypeId; }
            set { m_eObjectTypeId = value; }
        }

        public ObjectTypeName ObjectTypeName
        {
            get { return m_eObjectTypeName; }
            set { m_eObjectTypeName = value; }
        }

        public bool IsSelected
        {
            get { return m_bIsSelected; }
            set { m_bIsSelected = value; }
        }

        public int Value
        {
            get { return m_nValue; }
            set { m_nValue = value; }
        }

        public bool Linked
        {
            get { return m_bLinked; }
            set { m_bLinked = value; }
        }

        public bool IsOnCanvas
        {
            get { return m_bIsOnCanvas; }
            set { m_bIsOnCanvas = value; }
        }

        public bool IsDisplayable
        {
            get { return m_bIsDisplayable; }
            set { m_bIsDisplayable = value; }
        }

        public List<IomPointValueOfSet> SetOfValues
        {
            get { return m_oSetOfValues; }
            set { m_oSetOfValues = value; }
        }
    }

    /// <summary>
    /// One choice of a channel's "Use As" list.
    /// </summary>
    public class IomPointValueOfSet
    {
        private int m_nValue;
        private string m_strDescription;

        public IomPointValueOfSet(int nValue, string strDescription)
        {
            m_nValue = nValue;
            m_strDescription = strDescription;
        }

        public int Value
        {
            get { return m_nValue; }
        }

        public override string ToString()
        {
            return m_strDescription;
        }
    }

    /// <summary>
    /// An IOM object of the application linked to the module (IomObj): it carries no channel of
    /// its own, only the object's number on the module and its key in the application.
    /// </summary>
    public class IomPointAttribute : IomPoint
    {
        private int m_nIomObjId;

        public IomPointAttribute(int nIomObjId, string strExtendedKey)
            : base(null, null, null, strExtendedKey)
        {
            m_nIomObjId = nIomObjId;
        }

        public int IomObjId
        {
            get { return m_nIomObjId; }
        }
    }
}
