/*
 * Loads the read and write polling modes from the database's XML nodes into two lazily created
 * singletons that share one base lookup list, and maps each mode's numeric ID to a poll-mode enum
 * value. The first access to ReadModes.Instance or WriteModes.Instance builds its list by wrapping
 * each XML node in a ReadMode or a WriteMode, whose shared base constructor parses the ID and
 * Description attributes. Callers can look a mode up by its ID, given as an int or a numeric
 * string, or by its description without regard to case. Enumeration yields only modes whose ID is
 * above zero. The same ID maps to different enum values for read and write modes.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;

using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Devices.Gateway
{
    #region IOModes

    internal abstract class IOModes : IEnumerable<IN2InOutMode>
    {
        #region Fields

        /// <summary>
        /// Filled once by the subclass constructor. Every lookup scans it in order, so when IDs or
        /// descriptions repeat, the first entry wins.
        /// </summary>
        protected IList<IN2InOutMode> m_oListIOModes = new List<IN2InOutMode>();

        #endregion

        protected IOModes() { }

        #region Properties

        internal IN2InOutMode this[String strID]
        {
            get
            {
                // Convert.ToInt32 turns a null string into 0 and throws FormatException on
                // non-numeric text, so "7" looks up ID 7.
                int nID = Convert.ToInt32(strID);
                return this[nID];
            }
        }

        internal IN2InOutMode this[int nID]
        {
            get
            {
                // A linear scan that keeps the first item whose ID matches.
                IN2InOutMode oIOMOde = null;
                foreach (IN2InOutMode oItem in m_oListIOModes)
                {
                    if (oItem.ID == nID)
                    {
                        oIOMOde = oItem;
                        break;
                    }
                }

                // The assertion reports an unknown ID. If execution continues past it, the indexer
                // returns null.
                Check.Assert(oIOMOde != null, "IOMOdes.GetItem() - IOMOde not found for ID \"" + nID.ToString() +"\"");

                return oIOMOde;
            }
        }

        #endregion

        /// <summary>
        /// Compares descriptions without regard to case and returns the first match. Unlike the ID
        /// indexer, it returns null without asserting when nothing matches.
        /// </summary>
        internal IN2InOutMode GetItemFromDex(String strDescription)
        {
            foreach (IN2InOutMode oItem in m_oListIOModes)
            {
                if (String.Compare(oItem.Description, strDescription, true) == 0)
                    return oItem;
            }
            return null;
        }
        #region IEnumerable<IN2InOutMode> Members

        /// <summary>
        /// Modes with an ID of zero or below are skipped. For example, a WriteMode with ID 0, which
        /// maps to Off, can be fetched with this[0] but never appears in a foreach.
        /// </summary>
        public IEnumerator<IN2InOutMode> GetEnumerator()
        {
            foreach (IN2InOutMode oItem in m_oListIOModes)
            {
                if (oItem.ID > 0)
                {
                    yield return oItem;
                }
            }
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// Applies the same ID &gt; 0 filter, so generic and non-generic enumeration give the same
        /// items.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            foreach (IN2InOutMode mode in m_oListIOModes)
            {
                if (mode.ID > 0)
                {
                    yield return mode;
                }
            }
        }

        #endregion

    }

    #endregion

    #region ReadModes

    internal class ReadModes : IOModes
    {
        #region Fields

        /// <summary>
        /// Created on the first access to Instance. After that, the same list is reused for the
        /// life of the process.
        /// </summary>
        private static ReadModes ms_oInstance;

        #endregion

        private ReadModes()
        {
            // Now we read the aditional Read modesfromm dB
            foreach (XmlNode oNode in DBase.GetInstance().XmlReadModes)
            {
                m_oListIOModes.Add(new ReadMode(oNode));
            }
        }

        #region Properties

        internal static ReadModes Instance
        {
            get
            {
                // Only the first call reads DBase. Later calls return the cached object.
                if (ms_oInstance == null)
                    ms_oInstance = new ReadModes();

                return ms_oInstance;
            }
        }

        #endregion
    }

    #endregion

    #region WriteModes

    internal class WriteModes : IOModes
    {
        #region Fields

        private static WriteModes ms_oInstance;
        #endregion

        private WriteModes() 
        {
            foreach (XmlNode oNode in DBase.GetInstance().XmlWriteModes)
            {
                m_oListIOModes.Add(new WriteMode(oNode));
            }

        }

        #region Properties

        internal static WriteModes Instance
        {
            get
            {
                if (ms_oInstance == null)
                    ms_oInstance = new WriteModes();

                return ms_oInstance;
            }
        }

        #endregion

    }

    #endregion

    #region IOMode

    [Serializable()]
    internal abstract class IOMode : IN2InOutMode
    {
        protected int m_nID;
        protected string m_strDescription;

        internal IOMode(XmlNode oXmlNode)
        {
            // Both attributes must exist: a missing attribute causes a NullReferenceException, and
            // an ID that is not an integer makes int.Parse throw.
            m_nID = int.Parse(oXmlNode.Attributes["ID"].Value);
            m_strDescription = oXmlNode.Attributes["Description"].Value;
        }

        public int ID
        {
            get { return m_nID; }
        }

        public string Description
        {
            get { return m_strDescription; }
        }

        public abstract eN2PollMode ToEnum();

        public override string ToString()
        {
            return m_strDescription;
        }
    }

    #endregion

    #region ReadMode

    [Serializable()]
    internal class ReadMode : IOMode
    {
        internal ReadMode(XmlNode oXmlNode)
            :
            base(oXmlNode)
        { }

        /// <summary>
        /// Read IDs 1, 2 and 3 map to HeartBeat, On and OffErrorOnly. Any other ID, including 0 or
        /// 5, leaves eMode at the enum's zero value.
        /// </summary>
        public override eN2PollMode ToEnum()
        {
            eN2PollMode eMode = 0;
            switch (m_nID)
            {
                case 1:
                    eMode = eN2PollMode.eN2PollMode_HeartBeat;
                    break;

                case 2:
                    eMode = eN2PollMode.eN2PollMode_On;
                    break;

                case 3:
                    eMode = eN2PollMode.eN2PollMode_OffErrorOnly;
                    break;

                // If not declared will contain 0 - Off
            }
            return eMode;
        }

    }

    #endregion

    #region WriteMode

    [Serializable()]
    internal class WriteMode : IOMode
    {
        internal WriteMode(XmlNode oXmlNode)
            :
            base(oXmlNode)
        { }

        /// <summary>
        /// Write IDs 0 to 3 map to Off, HeartBeatOnChanges, OnChanges and ReadHeartBeatOnChanges.
        /// Any other ID, such as 4, returns the enum's zero value.
        /// </summary>
        public override eN2PollMode ToEnum()
        {
            eN2PollMode eMode = 0;
            switch (m_nID)
            {
                case 0:
                    eMode = eN2PollMode.eN2PollMode_Off;
                    break;

                case 1:
                    eMode = eN2PollMode.eN2PollMode_HeartBeatOnChanges;
                    break;

                case 2:
                    eMode = eN2PollMode.eN2PollMode_OnChanges;
                    break;

                case 3:
                    eMode = eN2PollMode.eN2PollMode_ReadHeartBeatOnChanges;
                    break;
            }
            return eMode;
        }
    }

    #endregion

}
