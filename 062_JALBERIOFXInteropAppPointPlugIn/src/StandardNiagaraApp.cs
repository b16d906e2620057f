/*
 * Exposes a COM-callable plug-in entry point. Launch builds a program object from a profile and
 * device set with AppBuilder.Build, then wraps it in an AppPointPlugInSvr. It hooks that server's
 * item-changed event only when a callback server is supplied, then launches it. On success it
 * fills a ProfileItems collection of read-only ProfileItem records and copies the server's XML
 * strings back through the ref parameters. The shared field m_oServer links Launch to the deletion
 * handler, and the remaining public methods forward to AppPointPlugInSvr.
 */
using System.Collections.Generic;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using JalberioDBFaces;

using JALBERIO.FX.UI.AppPointPlugIn;
using JALBERIO.FX.Interop.Builders;

namespace JALBERIO.FX.Interop.AppPointPlugIn
{
    /// <summary>
    /// Read-only record: every field is set once in the constructor and exposed only through
    /// getters. AutoDual generates a class interface that COM clients can bind to early or late.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class ProfileItem
    {
        private string m_strItemType = null;
        private string m_strKey = null;
        private string m_strName = null;
        private string m_strSnvtID = null;
        private bool m_bPermanent = false;
        /// <summary>
        /// These empty-string defaults never survive, because the constructor assigns every field,
        /// so a caller passing null gets null back.
        /// </summary>
        private string m_strValue = "";
        private string m_strTypeOverride = "";

        #region Constructor
        public ProfileItem(string strKey, string strName, string strItemType, string strSnvtID,
            bool bPermanent, string strValue, string strTypeOverride)
        {
            m_strItemType = strItemType;
            m_strKey = strKey;
            m_strName = strName;
            m_strSnvtID = strSnvtID;
            m_bPermanent = bPermanent;
            m_strValue = strValue;
            m_strTypeOverride = strTypeOverride;
        }
        #endregion

        #region Public Members
        [ComVisible(true)]
        public string Key
        {
            get { return m_strKey; }
        }

        [ComVisible(true)]
        public string Name
        {
            get { return m_strName; }
        }

        [ComVisible(true)]
        public string ItemType
        {
            get { return m_strItemType; }
        }

        [ComVisible(true)]
        public string TypeOverride
        {
            get { return m_strTypeOverride; }
        }

        [ComVisible(true)]
        public string SnvtID
        {
            get { return m_strSnvtID; }
        }

        [ComVisible(true)]
        public bool Permanent
        {
            get { return m_bPermanent; }
        }

        [ComVisible(true)]
        public string Value
        {
            get { return m_strValue; }
        }
        #endregion
    }

    /// <summary>
    /// Collection filled through Add and read by index, Count or enumeration. The indexer uses List
    /// indexing, so an index outside 0..Count-1 throws ArgumentOutOfRangeException.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class ProfileItems: IEnumerable, IProfileItems
    {
        private List<ProfileItem> m_oList = new List<ProfileItem>();

        #region Public Members
        [ComVisible(true)]
        public ProfileItem this[int idx]
        {
            get { return m_oList[idx]; }
        }

        [ComVisible(true)]
        public int Count
        {
            get { return m_oList.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            // List<T>.Enumerator is a struct, so this cast boxes it into the non-generic
            // IEnumerator that COM enumeration and foreach over IEnumerable use.
            return (IEnumerator)m_oList.GetEnumerator();
        }

        /// <summary>
        /// Items keep insertion order, and no key check is made, so duplicate keys are stored side
        /// by side.
        /// </summary>
        public void Add(string strKey, string strName, string strItemType,  string strSnvtID,
            bool bPermanent, string strValue, string strTypeOverride)
        {
            ProfileItem oPI = new ProfileItem(strKey, strName, strItemType, strSnvtID,
                bPermanent, strValue, strTypeOverride);
            m_oList.Add(oPI);
        }
        #endregion
    }

    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class AppPointPlugIn
    {
        /// <summary>
        /// Set only by a Launch call that receives a non-null server. It is read only inside the
        /// item-changed handler, which is hooked under the same condition.
        /// </summary>
        ICbkServer m_oServer = null;

        #region Public Functions
        [ComVisible(true)]
        public ProfileItems Launch(ICbkServer oServer, IDevice oSelectedVbDevice, IProfile oVbProfile, IDevices oVbDevices,
            string strUnitSystem, string strFXBuilderRootDir,
            ref string strXmlEvents, ref string strXmlTrends, ref string strXmlConditions, bool bForceJITCompile)
        {
            // Launch passes false as the last Build argument, where CheckLimits passes true.
            object oNiagaraProgram = AppBuilder.Build(oVbProfile, oVbDevices, strUnitSystem, strFXBuilderRootDir, false);
            AppPointPlugInSvr oAppPointSvr = new AppPointPlugInSvr(oNiagaraProgram, oSelectedVbDevice.GlobalKey, strUnitSystem, strFXBuilderRootDir,
                strXmlEvents, strXmlTrends, strXmlConditions, bForceJITCompile);
            // The handler dereferences m_oServer, so it is subscribed only when a server is
            // available to answer it.
            if (oServer != null)
            {
                m_oServer = oServer;
                oAppPointSvr.OnItemChanged += new AppPointPlugInSvr.ItemChanged(oAppPointSvr_OnItemChanged);
            }
            
            // The ref XML strings are overwritten only on success. On failure the caller keeps its
            // own strings and receives null instead of a collection.
            if (oAppPointSvr.LaunchPlugIn())
            {
                ProfileItems oProfileItems = new ProfileItems();
                ProfileItemsBuilder.Build(oAppPointSvr.FxApp, oProfileItems);
                strXmlEvents = oAppPointSvr.XmlEventsString;
                strXmlTrends = oAppPointSvr.XmlTrendsString;
                strXmlConditions = oAppPointSvr.XmlConditionsString;
                return oProfileItems;
            }
            else
                return null;
        }

        [ComVisible(true)]
        public bool CheckLimits(IProfile oVbProfile, IDevices oVbDevices,
            string strUnitSystem, string strFXBuilderRootDir)
        {
            object oNiagaraProgram = AppBuilder.Build(oVbProfile, oVbDevices, strUnitSystem, strFXBuilderRootDir, true);
            // This shorter constructor receives no selected device key, no XML strings and no
            // compile flag. It is used only to evaluate limits, and nothing is launched.
            AppPointPlugInSvr oAppPointSvr = new AppPointPlugInSvr(oNiagaraProgram, strUnitSystem, strFXBuilderRootDir);
            return oAppPointSvr.CheckLimits();
        }

        [ComVisible(true)]
        public void ExtractAPD(string strFileName)
        {
             AppPointPlugInSvr.ExtractAPD(strFileName);
        }

        [ComVisible(true)]
        public string GetDefaultType(string strTypeList, string strFXBuilderRootDir)
        {
            return AppPointPlugInSvr.GetDefaultType(strTypeList, strFXBuilderRootDir);
        }

        [ComVisible(true)]
        public string GetDefaultValue(string strSnvtID, string strFXBuilderRootDir, bool bFlatFormat)
        {
             return AppPointPlugInSvr.GetDefaultValue(strSnvtID, strFXBuilderRootDir, bFlatFormat);
        }
        #endregion

        #region Infrastructure
        /// <summary>
        /// Reports 0 for every context except ITEM_BEING_DELETED, where the server's IsItemUsed
        /// result is returned instead. The ref passes this method's own parameter copy, so any
        /// change the server makes to the key is not seen by the event raiser.
        /// </summary>
        private void oAppPointSvr_OnItemChanged(string strItemKey, ItemChangedContext eItemChangedContext, object oItemData, out int nItemChangedEventHandlerRetValue)
        {
            nItemChangedEventHandlerRetValue = 0;

            switch (eItemChangedContext)
            {
                case ItemChangedContext.ITEM_BEING_DELETED:
                    nItemChangedEventHandlerRetValue = m_oServer.IsItemUsed(ref strItemKey);
                    break;
            }
        }
        #endregion
    }
}
