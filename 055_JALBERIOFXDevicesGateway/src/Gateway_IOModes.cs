/*
 * IOModes is a lookup and enumeration over IOMode objects. ReadModes and WriteModes are its two
 * singletons. Each one is created on the first GetInstance call, and its private constructor loads
 * one mode per XML node from the matching DBase list. Lookup by numeric or string ID asserts in
 * debug builds when nothing matches. Lookup by description quietly returns null instead.
 * Enumeration hides every mode whose ID is 0 or less, while GetItem can still return those modes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Xml;

using JALBERIO.Common.Items;

namespace JALBERIO.FX.Devices.Gateway
{
    public abstract class IOModes : IEnumerable<IOMode>
    {
        #region Protected Fields

        protected List<IOMode> m_oListIOModes = new List<IOMode>();

        #endregion Protected Fields
        #region Public Methods

        /// <summary>
        /// Linear scan that returns the first match. When nothing matches, the debug assertion
        /// fires and the method returns null.
        /// </summary>
        public IOMode GetItem(int nID)
        {
            IOMode oIOModeFound = null;

            foreach (IOMode oIOModeCur in m_oListIOModes)
            {
                if (oIOModeCur.ID == nID)
                {
                    oIOModeFound = oIOModeCur;
                    break;
                }
            }

            Debug.Assert(oIOModeFound != null, "IOMOdes.GetItem() - IOMOde not found for ID \"" + nID.ToString() + "\"");

            return oIOModeFound;
        }

        /// <summary>
        /// int.Parse throws on non-numeric text before any search runs.
        /// </summary>
        public IOMode GetItem(string strID)
        {
            return GetItem(int.Parse(strID));
        }

        /// <summary>
        /// Compares both sides after ToUpper, so "fast poll" matches "FAST POLL". A null argument
        /// throws, and no match returns null without asserting.
        /// </summary>
        public IOMode GetItemFromDex(string strDescription)
        {
            foreach (IOMode oIOModeCur in m_oListIOModes)
            {
                if (oIOModeCur.Description.ToUpper() == strDescription.ToUpper())
                {
                    return oIOModeCur;
                }
            }

            return null;
        }
        #endregion Public Methods

        #region IEnumerable<IOMode> Members

        /// <summary>
        /// Yields only modes with ID above 0. The WriteModes entry K_ON_INIT (0) is therefore
        /// skipped here even though GetItem(0) can find it.
        /// </summary>
        public IEnumerator<IOMode> GetEnumerator()
        {
            foreach (IOMode oIOModeCur in m_oListIOModes)
            {
                if (oIOModeCur.ID > 0)
                {
                    yield return oIOModeCur;
                }
            }
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// Applies the same ID above 0 filter, so generic and non-generic enumeration yield the
        /// same items.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            foreach (IOMode oIOModeCur in m_oListIOModes)
            {
                if (oIOModeCur.ID > 0)
                {
                    yield return oIOModeCur;
                }
            }
        }
        #endregion IEnumerable Members
    }

    #region ReadModes Class

    public class ReadModes : IOModes
    {
        #region Public Fields

        /// <summary>
        /// These IDs are the cases ReadMode.ToEnum switches on.
        /// </summary>
        public const int K_COS_READING = 1;
        public const int K_SLOW_POLL   = 2;
        public const int K_FAST_POLL   = 3;

        #endregion Public Fields

        #region Private Fields

        private static ReadModes ms_oInstance = null;

        #endregion Private Fields

        #region Private Constructors

        /// <summary>
        /// The list is filled once, from DBase, on the first GetInstance call; modes added to the
        /// database after that are not picked up.
        /// </summary>
        private ReadModes()
        {
            foreach (XmlNode oXmlNode in DBase.GetInstance().ReadModes)
            {
                m_oListIOModes.Add(new ReadMode(oXmlNode as XmlNode));
            }
        }

        #endregion Private Constructors

        #region Public Methods

        public static ReadModes GetInstance()
        {
            // Lazy creation: the first caller triggers the database read, and every later caller
            // gets the same instance.
            if (ms_oInstance == null) ms_oInstance = new ReadModes();

            return ms_oInstance;
        }

        #endregion Public Methods
    }

    #endregion ReadModes Class

    #region WriteModes Class

    public class WriteModes : IOModes
    {
        #region Public Fields

        /// <summary>
        /// K_ON_INIT is 0, so this mode is left out of enumeration but remains reachable through
        /// GetItem. pSetDefaults fetches it that way.
        /// </summary>
        public const int K_ON_INIT           = 0;
        public const int K_ON_VALUE_CHANGE   = 1;
        public const int K_SLOW_WRITE        = 2;
        public const int K_FAST_WRITE        = 3;

        #endregion Public Fields

        #region Private Fields

        private static WriteModes ms_oInstance = null;

        #endregion Private Fields

        #region Private Constructors

        private WriteModes()
        {
            foreach (XmlNode oXmlNode in DBase.GetInstance().WriteModes)
            {
                m_oListIOModes.Add(new WriteMode(oXmlNode as XmlNode));
            }
        }

        #endregion Private Constructors

        #region Public Methods

        public static WriteModes GetInstance()
        {
            // Same lazy, create-once pattern as ReadModes.GetInstance.
            if (ms_oInstance == null) ms_oInstance = new WriteModes();

            return ms_oInstance;
        }

        #endregion Public Methods
    }

    #endregion WriteModes Class
}
