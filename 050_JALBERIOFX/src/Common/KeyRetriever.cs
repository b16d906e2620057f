/*
 * Builds lookup tables from keys to an application's items, so callers can resolve a key with
 * GetItem or GetApplicationElement. Items come from application objects, from network and device
 * profiles, or singly through LoadItem, and each item's fields are added recursively. For
 * application objects, flags choose among visible inputs, non-internal outputs and attributes, and
 * macro objects are walked into. The objects themselves go into a second table. Both tables use
 * Dictionary.Add, so loading a key already present throws ArgumentException.
 */
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Network;
using JALBERIO.Common.Application;
using JALBERIO.Common.Objects.Items;

namespace JALBERIO.FX.Common
{
    public class KeyRetriever : IKeyRetriever
    {
        #region Variables

        // Xref de los elementos aplicativos.
        private Dictionary<string, IApplicationItem> m_oDictAppItems = new Dictionary<string, IApplicationItem>();

        // Xref de los elementos aplicativos: Objetos
        private Dictionary<string, IApplicationElement> m_oDictAppElements = new Dictionary<string, IApplicationElement>();

        #endregion

        #region Functions Private Methods

        private void pLoadObjectItems(IEnumerable<IAppObject> oAppObjects, eKeyRetrieverParts KeyRetrieverParts)
        {
            // Each flag is tested on its own. For example, AppObjectInputs | AppObjectAttributes
            // loads inputs and attributes and skips outputs.
            bool bInputItems = ((KeyRetrieverParts & eKeyRetrieverParts.AppObjectInputs) > 0);
            bool bOutputItems = ((KeyRetrieverParts & eKeyRetrieverParts.AppObjectOutputs) > 0);
            bool bAttributesItems = ((KeyRetrieverParts & eKeyRetrieverParts.AppObjectAttributes) > 0);

            if (oAppObjects != null)
            {
                foreach (IAppObject oAppObject in oAppObjects)
                {
                    // The object is stored under its key whatever the flags are. If it does not
                    // implement IApplicationElement, the stored value is null, and a repeated key
                    // throws.
                    m_oDictAppElements.Add(oAppObject.Key, oAppObject as IApplicationElement);
                    // Load input items.
                    if (bInputItems)
                    {
                        if (oAppObject.Inputs != null)
                        {
                            foreach (IObjectItem oInput in oAppObject.Inputs)
                            {
                                if (oInput.IsVisible)
                                {
                                    pLoadItem(oInput);
                                }
                            }
                        }
                    }

                    // Load Output items.
                    if (bOutputItems)
                    {
                        if (oAppObject.Outputs != null)
                        {
                            foreach (IOutput oOutput in oAppObject.Outputs)
                            {
                                if (oOutput.IsVisible)
                                {
                                    // Outputs must be visible and not internal, while inputs and
                                    // attributes need only be visible.
                                    if (!oOutput.IsInternal)
                                    {
                                        pLoadItem(oOutput);
                                    }
                                }
                            }
                        }
                    }

                    // Load Attributes items.
                    if (bAttributesItems)
                    {                        
                        if (oAppObject.Attributes != null)
                        {
                            foreach (IObjectItem oAttribute in oAppObject.Attributes)
                            {
                                if (oAttribute.IsVisible)
                                {
                                    pLoadItem(oAttribute);
                                }
                            }
                        }
                    }
                    if (oAppObject is IMacroObject)
                    {
                        // Objects inside a macro are loaded with the same flags, so both their
                        // items and the objects themselves become reachable by key.
                        pLoadObjectItems(((IMacroObject)oAppObject).AppObjects, KeyRetrieverParts);
                    }
                }
            }
        }

        private void pLoadItem(IApplicationItem oItem)
        {
            // An item with an empty key is not indexed, but its fields are still walked, so a
            // keyless container still exposes its keyed fields. A null key passes this test, and
            // Add then throws ArgumentNullException.
            if (oItem.Key != "") m_oDictAppItems.Add(oItem.Key, oItem);
            if (oItem.Fields != null) pLoadFields(oItem.Fields);
        }

        private void pLoadFields(IFieldItems oFields)
        {
            foreach (IApplicationItem oItem in oFields)
            {
                pLoadItem(oItem);
            }
        }

        private void pUnloadItem(IApplicationItem oItem)
        {
            // Mirrors pLoadItem. Remove ignores keys that are not present, so unloading twice does
            // not throw.
            if (oItem.Key != "") m_oDictAppItems.Remove(oItem.Key);
            if (oItem.Fields != null) pUnloadFields(oItem.Fields);
        }

        private void pUnloadFields(IFieldItems oFields)
        {
            foreach (IApplicationItem oItem in oFields)
            {
                pUnloadItem(oItem);
            }
        }

        #endregion

        #region Methods Public

        public IApplicationItem GetItem(string strKey)
        {
            IApplicationItem oRet = null;
            // Returns null for an unknown key instead of throwing; a null key makes TryGetValue
            // throw ArgumentNullException.
            m_oDictAppItems.TryGetValue(strKey, out oRet);
            return oRet;
        }

        /// <summary>
        /// Adds to the existing tables rather than clearing them first, so loading the same objects
        /// twice throws on the repeated keys.
        /// </summary>
        public void LoadAppObjects(IEnumerable<IAppObject> oAppObjectList, eKeyRetrieverParts KeyRetrieverParts)
        {
            pLoadObjectItems(oAppObjectList, KeyRetrieverParts);
        }

        public void LoadNetworkProfile(INetworkProfile oNetworkProfile)
        {
            // A null profile is ignored; otherwise each network item and its fields are added.
            if (!(oNetworkProfile == null))
            {
                foreach (INetworkItem oItem in oNetworkProfile.NetworkItems)
                {
                    pLoadItem(oItem);
                }
            }
        }

        /// <summary>
        /// The profile itself must not be null. Its permanent items, volatile items and attributes
        /// are loaded in that order, and any of the three that is null is skipped.
        /// </summary>
        public void LoadDeviceProfile(IProfile<IDeviceItem> oDeviceProfile)
        {
            if (oDeviceProfile.PermanentItems != null)
            {
                foreach (IDeviceItem oItem in oDeviceProfile.PermanentItems)
                {
                    pLoadItem(oItem);
                }
            }

            if (oDeviceProfile.VolatilesItems != null)
            {
                foreach (IDeviceItem oItem in oDeviceProfile.VolatilesItems)
                {
                    pLoadItem(oItem);
                }
            }

            if (oDeviceProfile.Attributes != null)
            {
                foreach (IMacroAttribute oItem in oDeviceProfile.Attributes)
                {
                    pLoadItem(oItem);
                }
            }
        }

        public void LoadItem(IApplicationItem oAppItem)
        {
            pLoadItem(oAppItem);
        }

        /// <summary>
        /// Removes the item and its fields from the item table only; objects loaded through
        /// LoadAppObjects stay in the element table.
        /// </summary>
        public void UnloadItem(IApplicationItem oAppItem)
        {
            pUnloadItem(oAppItem);
        }

        public IApplicationElement GetApplicationElement(string strKey)
        {
            IApplicationElement oRet = null;
            m_oDictAppElements.TryGetValue(strKey, out oRet);
            return oRet;
        }

        #endregion
    }
}
