using System;
using System.Collections.Generic;

using JALBERIO.FX.Applications.Data;

using JALBERIO.Common.Macro;
using JALBERIO.Common.Application;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Events;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Provides the automatic remapping of the Application's keys
    /// </summary>
    public class ApplicationKeysRemapper
    {
        /// <summary>
        /// Conteins the MAP of all the mapped keys.
        /// <b>Key</b> old key
        /// <b>Value</b> new key.
        /// </summary >
        static Dictionary<string, string> m_MappingKeys;

        /// <summary>
        /// Returns all the keys that have been remapped.
        /// </summary>
        /// <returns>All the remapped keys</returns>
        public static IEnumerable<string> GetRemappedKeys()
        {
            IEnumerable<string> oAllKeys = null;

            // Null means RemapKeys has not yet been called. The map is static, so it reflects the
            // most recent remapping by any instance.
            if (m_MappingKeys != null)
            {
                oAllKeys = m_MappingKeys.Keys;
            }

            return oAllKeys;
        }

        /// <summary>
        /// Returns the remapped key of a given object.
        /// </summary>
        /// <param name="sObjectKey">The key that has to be remapped.</param>
        /// <returns>The new key.</returns>
        public static string GetNewKey(string sObjectKey)
        {
            string sNewKey = sObjectKey;
            string sMappedKey;

            // Unmapped keys, and every key before the first remap, are returned unchanged.
            if (m_MappingKeys != null && m_MappingKeys.TryGetValue(sObjectKey, out sMappedKey))
            {
                sNewKey = sMappedKey;
            }

            return sNewKey;
        }

        /// <summary>
        /// Remaps all the keys specific fo the FX generation 5
        /// The c# automatic closure requires that the Macroreference is id xxx
        /// instad of Scxxx.
        /// The BACnetProfile/FHT10 Device name changes from Sxx to MNC_BACnetxxx.
        /// This cause every composed key to be out of sync, and all
        /// those keys containing the changed Device name must then be redefined.
        /// </summary>
        /// <param name="oApplication">The Application to remap all the keys of its Application Element.</param>
        public void RemapKeys(IApplication oApplication)
        {
            // The trends and events data structures have to be refers to the
            // old keys, and until th end of this function no structures must
            // be remapped. At the end of the process all structures will be invlaidaded.
            m_MappingKeys = new Dictionary<string, string>();
            
            // Enforce the application images to implement the the C# sorting of the 
            // AppObjects collection (vbkey -> ojectindex)
            pSortApplicationElements(oApplication);

            IContainerElement oContainer;

            foreach (IDeviceApplication oDeviceApp in oApplication.DeviceApplications)
            {
                oContainer = oDeviceApp as IContainerElement;

                // Containers are renumbered after sorting so that the new keys follow the sorted
                // order.
                pRemapContainerKeys(oContainer);
            }

            // Events and trends are remapped last, because their old prefixes are looked up in the
            // map filled by the container pass.
            pRemapEventsKeys(oApplication);
            pRemapTrendsKeys(oApplication);
        }


        /// <summary>
        /// Sorts all the Application's object in order to turn out the 
        /// complianec with thr FX 5.0.0.0 backend.
        /// In FX 5.0.0.0 all te AppObject must be sorted by the key of type OxxxX.
        /// </summary>
        /// <param name="oApplication">The application that has to be sorted.</param>
        private void pSortApplicationElements(IApplication oApplication)
        {
            foreach (IDeviceApplication oDApp in oApplication.DeviceApplications)
            {
                pSortAppObjects(oDApp.AppObjects);
            }
        }

        /// <summary>
        /// Recursive implementation of the Macro_BaseApplication::SortObject() 
        /// function in C#.
        /// </summary>
        /// <param name="oAppObjects"></param>
        private void pSortAppObjects(IAppObjects oAppObjects)
        {
            // 1. Sort the collection.
            oAppObjects.Sort(new AppAbjecComparer());

            // 2. Iterate throgh Objects collection and sort sub-collections
            int nCount = oAppObjects.Count;

            for (int i = 0; i < nCount; i++)
            {
                IMacroObject oMacroObj = oAppObjects[i] as IMacroObject;
                if (oMacroObj != null)
                {
                    // If AppObjects is not an IAppObjects, the cast gives null, and the recursive
                    // call throws on Sort.
                    pSortAppObjects(oMacroObj.AppObjects as IAppObjects);
                }
            }
        }
           

        /// <summary>
        /// Rmaps t he Keys of the Trends acconding to the new key mapping.
        /// Trends requires a dual remapping strategy.
        /// Keys of Trends recorded on Objects: the leading key of the "object part" need to be remapped with the 
        /// recording ojbect's key {objectKey}:xx.rou.recordin### where xx can be MM or RT. Keys of Trend recorded on
        /// XBuSlots {xKey}:xx.trends.rXx where xx can be MM or Rt. 
        /// Datalogger keys are loaded in the identified section and thus requires no rematapping
        /// </summary>
        /// <param name="oApplication"></param>
        private void pRemapTrendsKeys(IApplication oApplication)
        {
            string sLastPartKey = "";
            string sMainPartKey;
            string sNewKey;
            
            foreach (IDeviceApplication oDeviceApp in oApplication.DeviceApplications)
            {
                foreach (ITrend oTrend in oDeviceApp.TrendContainer.Trends)
                {
                    sLastPartKey = "";
                    // the key refers to the key of recording Objects
                    // a trend has a structure like this:
                    // {ObkectKey}:MM.ROU.RecordingXXX.IN1:PV
                    // where:
                    // {ObkectKey} is the key of the recorded object 
                    //          format either SXX + ProgramIndex, or MNC_BACnetXX + ProgramIndex 
                    // MM.ROU is a constant
                    // RecordingXXX is a record id
                    // IN1:PV is tehe name of the recorder object's property
                    sMainPartKey = pExtractObjectKey(oTrend.Key, out sLastPartKey);
                    
                    // Get the mapped key for the object part of the trend 
                    sNewKey = null;
                    // The prefix is looked up as it stands, so a key without the marker gives an
                    // empty prefix and is left unchanged.
                    m_MappingKeys.TryGetValue(sMainPartKey, out sNewKey);

                    // Remap the trend if necessary.
                    if (!String.IsNullOrEmpty(sNewKey))
                    {
                        oTrend.Key = sNewKey + sLastPartKey;
                    }
                }
            }
        }

        /// <summary>
        /// Remaps the keys of the events according to the key mapping.
        /// Events require a dual remapping strategy.
        /// Alarms recorded on Objects: the leading key of the "object part" need to be remapped with the 
        /// recorded ojbect's key {objectKey}:xx.rou.recordin### where xx can be MM or RT. Keys of Trend recorded on
        /// XBuSlots {xKey}:xx.alarms.rXx where xxx can be MM or Rt. 
        /// </summary>
        /// <param name="oApplication">The application that containers events that have to be remapped.</param>
        private void pRemapEventsKeys(IApplication oApplication)
        {
            string sLastPartKey = "";
            string sMainPartKey;
            string sNewKey;

            foreach (IDeviceApplication oDeviceApp in oApplication.DeviceApplications)
            {
                foreach (IEvent oEvent in oDeviceApp.Events)
                {
                    sLastPartKey = "";

                    sMainPartKey = pExtractObjectKey(oEvent.EventKey, out sLastPartKey);

                    sNewKey = null;
                    m_MappingKeys.TryGetValue(sMainPartKey, out sNewKey);
                    if (!String.IsNullOrEmpty(sNewKey))
                    {
                        oEvent.EventKey = sNewKey + sLastPartKey;
                    }
                }
            }
        }

        /// <summary>
        /// Extract the Object key from a container's key.
        /// </summary>
        /// <param name="key">A key of a container.</param>
        /// <param name="sLastPartKey">The key suffix.</param>
        /// <returns></returns>
        private string pExtractObjectKey(string key, out string sLastPartKey)
        {
            string sMainPart = "";
            sLastPartKey = key;
            // The code searches for the literal text "\ROU" (backslash, R, O, U), which is
            // case-sensitive. For a key like "S1/O3\ROU.Rec1", the prefix is "S1/O3" and the
            // suffix is "\ROU.Rec1". Without the marker, the prefix is empty and the suffix is the
            // whole key.
            int nPosLast = key.IndexOf("\\ROU");

            if (nPosLast >= 0)
            {
                sMainPart = key.Substring(0, nPosLast);
                sLastPartKey = key.Substring(nPosLast);
            }

            return sMainPart;
        }



        /// <summary>
        /// Remaps all the key of the specified container.
        /// </summary>
        /// <param name="oContainer"></param>
        private void pRemapContainerKeys(IContainerElement oContainer)
        {
            int nCount = oContainer.AppElements.Count;
            
            // Some containers might have difference keys due to experimental manipulations.
            // Set the expected key as the obeject's parent key followsd by /On, where n is the execute
            // order index, starting with 1.
            string sKey = "";
            // Each child's key is its parent's key plus "/O" and a 1-based position. For example,
            // under "S1", the third element becomes "S1/O3".
            sKey = ((IApplicationElement)oContainer).Key + "/";

            for (int i = 0; i < nCount; ++i)
            {
                IApplicationElement oAppObject = oContainer.AppElements[i];
                string sOldKey = oAppObject.Key;
                
                // The string "O" and the numeric index follows the slash
                string sNewKey = sKey + "O" + (i+1);
                if (sOldKey != sNewKey)
                {
                    oAppObject.Key = sNewKey;
                    // Add throws on a duplicate old key, so two elements that share a key abort
                    // the remap after some keys are already changed.
                    m_MappingKeys.Add(sOldKey, sNewKey);
                }

                // Child keys are built from the parent's new key, so a renamed parent renames its
                // whole subtree.
                if (oAppObject is IContainerElement)
                {
                    // Recursive call.
                    pRemapContainerKeys(oAppObject as IContainerElement);
                }
            }
        }

        #region Sorting structures

        // Sorting comparer
        // ------------------
        class AppAbjecComparer : IComparer<IAppObject>
        {
            public int Compare(IAppObject x, IAppObject y)
            {
                // The comparer orders items by ExecOrderWeight ascending. Null arguments are not
                // handled.
                return x.ExecOrderWeight.CompareTo(y.ExecOrderWeight);
            }
        }
         #endregion Sorting structures
    }
}
