/*
 * Removes an application element's connections in both directions and records what was changed.
 * Concrete extractors implement ExtractElement, and the protected helpers here walk downstream
 * through targets and upstream through sources. Each step strips continuations, drops interface
 * points that no remaining consumer still needs, and runs a per-object manipulator on the objects
 * that were touched. Messages and errors go into m_info. Objects the manipulators flag for
 * indirect removal and the connections they want restored build up in two lists that
 * ApplicationDistiller reads once ExtractElement returns.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Types;
using JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators;
namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{

    /// <summary>
    /// Holds per-extraction state, so ApplicationDistiller creates a fresh instance for each
    /// element it extracts.
    /// </summary>
    public abstract class AppElementExtractor
    {

        /// <summary>
        /// Never assigned in this class, but every helper writes messages or errors into it, so it
        /// must be set before any helper runs.
        /// </summary>
        protected ElementExtractionInfo m_info;
        /// <summary>
        /// Passed to the reconnect-only manipulators; the distiller removes each element listed
        /// here after extraction.
        /// </summary>
        private ObservableSet<IApplicationElement> m_IndirectRemovedObjects;
        /// <summary>
        /// Passed to the same manipulators as the set above; the distiller replays these entries in
        /// pReconnect after the removals.
        /// </summary>
        private List<ReconnectionInfo> m_ReconnectionInfo;

        public AppElementExtractor()
        {
            m_IndirectRemovedObjects = new ObservableSet<IApplicationElement>();
            m_ReconnectionInfo = new List<ReconnectionInfo>();
        }

        public IEnumerable<IApplicationElement> IndirectRemovedObjects
        {
            get
            {
                return m_IndirectRemovedObjects;
            }
        }

        public List<ReconnectionInfo> ReconnectionInfo
        {
            get
            {
                return m_ReconnectionInfo;
            }
        }

        /// <summary>
        /// Implemented per element kind; the result is added to the distiller's message list.
        /// </summary>
        public abstract ElementExtractionInfo ExtractElement(ApplicationSynchronizer synchronizer, IApplicationTemplate oApplication, object oElement);

        /// <summary>
        /// Walks downstream depth-first. For each target it strips the continuation, recurses into
        /// that target's own targets, drops the target from its owning container if one was found,
        /// unlinks it and lets its object's manipulator react.
        /// </summary>
        protected void pDisconnectAndRemoveTargets(ApplicationSynchronizer synchronizer, IApplicationTemplate oApplication, ISource oSource)
        {
            if (oSource.Targets != null && oSource.Targets.Count > 0)
            {
                pGetContainer(oApplication, oSource as IApplicationItem, true);
                foreach (ITarget oTarget in oSource.Targets)
                {

                    ISource oTargetSource = oTarget as ISource;

                    // Resolved at object level, so for a plain input this is the object that owns
                    // the target.
                    IContainerElement oTargetContainer = pGetContainer(oApplication, oTarget as IApplicationItem, false);

                    ContinuationRemover remover = new ContinuationRemover(oTargetContainer, oSource, oTarget, m_info);
                    remover.Remove();

                    // Recurses before the target is unlinked, so the whole chain below this target
                    // is removed first.
                    pDisconnectAndRemoveTargets(synchronizer, oApplication, oTargetSource);
                    m_info.Messages.Add("Removed Output Connection: " + ApplicationDistiller.GetItemDescription(oSource as IApplicationItem) + " => " + ApplicationDistiller.GetItemDescription(oTarget as IApplicationItem));

                    // No container means the category is not handled in pGetContainer, so the
                    // target stays in place and is only unlinked.
                    if (oTargetContainer != null)
                    {
                        m_info.Messages.Add("Removed Target Item: " + ApplicationDistiller.GetItemDescription(oTarget as IApplicationItem));
                        oTargetContainer.RemoveInterfacePoint(oTarget as IApplicationItem);
                        synchronizer.AddRemovedItem(oTarget as IApplicationItem);
                    }

                    // Only the back-pointer is cleared here; the forward list is emptied once
                    // after the loop.
                    oTarget.Source = null;
                    // The manipulator chosen by the owning object's SwID may reconnect or queue
                    // objects for indirect removal.
                    if (oTarget is IObjectItem)
                    {
                        ObjectManipulator manipulator = pGetObjectManipulator(oApplication, oTarget as IObjectItem);
                        manipulator.Manipulate();
                    }
                }
                // Clearing after the loop, not per target, leaves the collection being enumerated
                // unchanged while the loop runs.
                oSource.Targets.Clear();
            }
        }

        /// <summary>
        /// Walks upstream from a target and unlinks it from its source. A source, or the struct
        /// root of a field source, is removed only when no other consumer still draws from it.
        /// </summary>
        protected void pDisconnectAndRemoveSource(ApplicationSynchronizer synchronizer, IApplicationTemplate oApplication, IApplicationElement oAppObject, ITarget oTarget, int level)
        {
            ISource oSource = oTarget.Source;
            if (oSource != null)
            {
                IApplicationItem oSourceItem = oSource as IApplicationItem;
                // For a field item, the struct root is the interface point the container holds, so
                // it is what gets removed and recursed on.
                IApplicationItem app = oSourceItem.IsFieldItem ? (IApplicationItem)((IStructItem)oSourceItem).RetrieveRoot() : oSourceItem;
                IContainerElement oContainer = pGetContainer(oApplication, oSourceItem, false);
                pRemoveConnectionAndContinuation(oContainer, oSource, oTarget);

                ITarget target = app as ITarget;
                // Goes further upstream only when the root is itself fed and unshared, so a chain
                // that other consumers use stays intact.
                if (target != null && target.Source != null && !pIsSharedSource(oAppObject as IAppObject, oSource, oTarget))
                {
                    pDisconnectAndRemoveSource(synchronizer, oApplication, oAppObject, target, level - 1);
                }

                // InternalConnected sources are kept even when unshared; a null container, from an
                // unhandled category, also keeps the item.
                if (!pIsSharedSource(oAppObject as IAppObject, oSource, oTarget) && !((IConnectionItem)oSource).InternalConnected && oContainer != null)
                {
                    m_info.Messages.Add("Removed Source Item: " + ApplicationDistiller.GetItemDescription(app));

                    oContainer.RemoveInterfacePoint(app);
                    synchronizer.AddRemovedItem(app);
                }
                // Attributes get no manipulator; other object items let their owner react to the
                // lost output.
                if (oSource is IObjectItem && !(oSource is IAttribute))
                {
                    ObjectManipulator oManipulator = pGetObjectManipulator(oApplication, oSource as IObjectItem);
                    oManipulator.Manipulate();
                }
            }
        }

        /// <summary>
        /// Breaks a single link, both the forward list and the back-pointer, and removes its
        /// continuation. If a mandatory input of a non-macro object is left open, this reports an
        /// error.
        /// </summary>
        private void pRemoveConnectionAndContinuation(IContainerElement oContainer, ISource oSource, ITarget oTarget)
        {
            IApplicationItem oCurrItem = oSource as IApplicationItem;
            oSource.Targets.Remove((oTarget));
            oTarget.Source = null;
            ContinuationRemover oContinuationRemover = new ContinuationRemover(oContainer, oSource, oTarget, m_info);
            oContinuationRemover.Remove();

            IObjectItem oItem = oTarget as IObjectItem;
            // The error is keyed by the owning object's key, so pRemoveObject can withdraw it if
            // that object is removed later.
            if (oItem != null && !(oItem.ContainerObject is IMacroObject) && oItem.IsMandatory)
            {
                string sSwName = oItem.ContainerObject.Name;
                string sNodeKey = oItem.ContainerObject.Key;
                m_info.AddError(eErrorReason.MandatoryUnconnected,  sNodeKey, "Removing Connection: " + ApplicationDistiller.GetItemDescription(oCurrItem) + " => " + ApplicationDistiller.GetItemDescription(oTarget as IApplicationItem) + ", mandatory input of object '" + sSwName + "'  remains unconnected.");
            }            

            // The label comes from the source's category: attribute sources are logged as
            // "Attribute", all others as "Input".
            string strItemType = "Input";
            if (oCurrItem.ItemCategory == eItemCategory.Attribute) strItemType = "Attribute";
            m_info.Messages.Add("Removed " + strItemType + " Connection: " + ApplicationDistiller.GetItemDescription(oCurrItem) + " => " + ApplicationDistiller.GetItemDescription(oTarget as IApplicationItem));            
        }

        /// <summary>
        /// Returns true when something other than the extracted object and this target still
        /// consumes the source. Example: a source feeds inputs of objects A and B; extracting A
        /// gives drains {A, B}, removing A leaves {B}, so the result is true and the source is
        /// kept.
        /// </summary>
        protected bool pIsSharedSource(IAppObject oAppObject, ISource src, ITarget oTarget)
        {
            bool oRetVal = false;            
            ObservableSet<IAppObject> oDrainObjects = new ObservableSet<IAppObject>();
            ObservableSet<IApplicationItem> oDrainItems = new ObservableSet<IApplicationItem>();

            if ((src as IApplicationItem).IsFieldItem)
            {
                // A field item collects from its struct root, so consumers of sibling fields count.
                ISource root = (ISource)(((IStructItem)(src as IApplicationItem)).RetrieveRoot());
                pAddDrainObjects(oDrainObjects, oDrainItems, root);
            }
            else
            {
                pAddDrainObjects(oDrainObjects, oDrainItems, src);
            }
            // The object being extracted and the link being cut do not count as other consumers.
            oDrainObjects.Remove(oAppObject);
            oDrainItems.Remove(oTarget as IApplicationItem);
            oRetVal = (oDrainObjects.Count > 0 || oDrainItems.Count > 0);
            return oRetVal;
        }

        /// <summary>
        /// Finds the container that holds an item as an interface point, chosen by item category;
        /// categories not listed return null. The key must contain a backslash on the paths that
        /// split it, otherwise Substring throws.
        /// </summary>
        protected IContainerElement pGetContainer(IApplicationTemplate oApplication, IApplicationItem oItem, bool IgnoreObjectLevel)
        {
            IContainerElement oRetVal = null;

            switch (oItem.ItemCategory)
            {
                case eItemCategory.DeviceInput:
                case eItemCategory.DeviceOutput:
                case eItemCategory.PermanentDeviceInput:
                    // The device name is the part of the key before the first backslash, e.g. key
                    // "D1\In" gives "D1".
                    string sDevName = oItem.Key.Substring(0, oItem.Key.IndexOf("\\"));
                    oRetVal = oApplication.DeviceApplications[sDevName] as IContainerElement;
                    break;
                case eItemCategory.Input:
                case eItemCategory.Output:
                    // With IgnoreObjectLevel the lookup returns the container one level above the
                    // owning object, not the object itself.
                    if (IgnoreObjectLevel)
                    {
                        oRetVal = pGetContainerByKey(oItem.Key, (IContainerElement)oApplication, IgnoreObjectLevel);
                    }
                    else
                        oRetVal = (oItem as IObjectItem).ContainerObject as IContainerElement;
                    break;
                case eItemCategory.Attribute:                    
                    if (oItem is IMacroAttribute)
                        oRetVal = pGetContainerByKey(oItem.Key, (IContainerElement)oApplication, false);
                    else
                        oRetVal = (oItem as IObjectItem).ContainerObject as IContainerElement;
                    break;
                case eItemCategory.VolatileInput:
                case eItemCategory.PermanentInput:
                    // Volatile and permanent inputs live directly on the application.
                    oRetVal = oApplication as IContainerElement;
                    break;
            }
            return oRetVal;
        }

        /// <summary>
        /// Walks the slash-separated path in front of the first backslash, matching keys
        /// cumulatively at each level. Example: "M1/O2\In" looks up "M1" in the application, then
        /// "M1/O2" inside M1. The result is O2 if it is a container, or its container M1 when
        /// IgnoreObjectLevel is set.
        /// </summary>
        private IContainerElement pGetContainerByKey(string k, IContainerElement oApplication, bool IgnoreObjectLevel)
        {
            string sKey = k.Substring(0, k.IndexOf("\\"));
            string[] containers = sKey.Split('/');
            IContainerElement oCurrChild = oApplication;
            IApplicationElement oRetVal = null;
            string sCompleteKey = "";
            // A segment that is not found, or is not a container, leaves the level unchanged, so
            // the next segment is searched at the same level.
            foreach (string container in containers)
            {
                sCompleteKey += container;
                oRetVal = oCurrChild.AppElements.Find(delegate(IApplicationElement appEl) { return appEl.Key == sCompleteKey; });
                if (oRetVal is IContainerElement)
                {
                    oCurrChild = (IContainerElement)oRetVal;
                }
                sCompleteKey += "/";
            }
            // Takes the container of the last element looked up; if that lookup found nothing this
            // dereferences null.
            if (IgnoreObjectLevel)
            {
                oCurrChild = oRetVal.Container;
            }
            return oCurrChild;
        }

        /// <summary>
        /// Picks the manipulator from the owning object's SwID, compared upper-case. No owning
        /// object gives an empty id and falls to the default.
        /// </summary>
        private ObjectManipulator pGetObjectManipulator(IApplication oApplication, IObjectItem iObjectItem)
        {
            ObjectManipulator oRetVal = null;
            IAppObject oAppObject = iObjectItem.ContainerObject;
            IApplicationElement anAppEl = oAppObject as IApplicationElement;
            // When the owner is not an application element, it is found by walking the item's key
            // path instead.
            if (anAppEl == null)
                anAppEl = pGetContainerByKey(iObjectItem.Key, (IContainerElement)oApplication, false);

            IContainerElement container = anAppEl.Container;
            string sOB = (oAppObject == null) ? "" : oAppObject.SwID.ToUpper();
            switch (sOB)
            {
                case "O_MAXIMUM8_ID":
                case "O_MINIMUM8_ID":
                case "O_AVERAGE8_ID":
                    oRetVal = new NOPManipulator(eManipulationModes.None, container, oAppObject, iObjectItem, m_info);
                    break;
                // Only the reconnect-only manipulators receive the shared removal and reconnection
                // lists.
                case "O_SELECTR_ID":
                    oRetVal = new SelectorManipulator(eManipulationModes.ReconnectOnly, container, oAppObject, iObjectItem, m_info, m_IndirectRemovedObjects, m_ReconnectionInfo);
                    break;
                case "O_PLC_ID":
                    oRetVal = new PLCManipulator(eManipulationModes.None, oApplication, container, oAppObject, iObjectItem, m_info);
                    break;
                case "O_AND_ID":
                case "O_OR_ID":
                    oRetVal = new ObsoleteLogicObjectManipulator(eManipulationModes.ReconnectOnly, container, oAppObject, iObjectItem, m_info, m_IndirectRemovedObjects, m_ReconnectionInfo);
                    break;
                case "O_XOR_ID":
                    oRetVal = new NOPManipulator(eManipulationModes.None, container, oAppObject, iObjectItem, m_info);
                    break;
                case "O_AVERAGE_ID":
                    oRetVal = new NOPManipulator(eManipulationModes.None, container, oAppObject, iObjectItem, m_info);
                    break;
                case "O_MAXIMUM_ID":
                case "O_MINIMUM_ID":
                    oRetVal = new ObsoleteMaxMinManipulator(eManipulationModes.ReconnectOnly, container, oAppObject, iObjectItem, m_info, m_IndirectRemovedObjects, m_ReconnectionInfo);
                    break;
                // Unlisted ids get a manipulator with mode None.
                default:
                    oRetVal = new NOPManipulator(eManipulationModes.None, container, oAppObject, iObjectItem, m_info);
                    break;
            }
            return oRetVal;
        }

        /// <summary>
        /// Collects the end consumers of a source into two sets. Objects that own a final target go
        /// in oDrainObjects; targets not owned by a non-macro object go in oDrainItems. Struct
        /// sources and struct targets also contribute the consumers of each field.
        /// </summary>
        private void pAddDrainObjects(ObservableSet<IAppObject> oDrainObjects, ObservableSet<IApplicationItem> oDrainItems, ISource src)
        {
            IApplicationItem anItem = src as IApplicationItem;
            if (anItem.Type is IStructType)
            {
                foreach (IFieldItem child in ((IStructItem)anItem).Fields)
                {
                    ISource childSource = (ISource)child;
                    pAddDrainObjects(oDrainObjects, oDrainItems, childSource);
                }

            }
            // A target that feeds further targets is followed, not counted; only targets that end
            // the chain become drains.
            foreach (ITarget oTarget in src.Targets)
            {
                IApplicationItem oTargetItem = (IApplicationItem)oTarget;
                ISource oTargetSource = oTargetItem as ISource;
                if (((oTargetSource as IApplicationItem)).Type is IStructType)
                {
                    foreach (IFieldItem field in ((IStructItem)(oTargetSource as IApplicationItem)).Fields)
                    {
                        ISource oSubSource = (ISource)field;
                        pAddDrainObjects(oDrainObjects, oDrainItems, oSubSource);
                    }
                }
                if (oTargetSource.Targets != null && oTargetSource.Targets.Count > 0)
                {
                    pAddDrainObjects(oDrainObjects, oDrainItems, oTargetSource);
                }
                else
                {
                    // Macro-owned end items are counted by item, since the macro itself is not
                    // treated as a consumer object.
                    IObjectItem oTargetObjectItem = oTargetItem as IObjectItem;
                    if (oTargetObjectItem != null && !(oTargetObjectItem.ContainerObject is IMacroObject))
                        oDrainObjects.Add(oTargetObjectItem.ContainerObject);
                    else
                        oDrainItems.Add(oTargetItem);
                }
            }
        }
    }
}
