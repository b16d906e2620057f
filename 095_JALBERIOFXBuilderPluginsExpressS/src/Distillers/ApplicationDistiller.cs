/*
 * Removes from an application template every element whose key is linked to a condition that
 * evaluates false, then reconnects and synchronizes. Distill evaluates the conditions into a key
 * list, scans the container tree recursively, then scans the network profile. Each matching
 * element is handed to a new extractor, and the objects it queues are removed in cascading rounds.
 * Its reconnection requests are pruned of anything touching removed objects and then applied.
 * Every extraction result is collected and returned as DistillingMessages.
 */
using System.Collections.Generic;
using System.Linq;
using JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Workflows;
using JALBERIO.Common.Conditions;
using System;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    /// <summary>
    /// Single-use: m_ElementsToRemove and m_infoMessages build up across a Distill call and are
    /// never reset.
    /// </summary>
    public class ApplicationDistiller
    {
        private IConditionEvaluator m_ConditionEvaluator = null;
        private List<ElementExtractionInfo> m_infoMessages = null;


        /// <summary>
        /// Keys of elements linked to false conditions; may hold duplicates, which is harmless
        /// because it is only searched with Contains.
        /// </summary>
        private List<string> m_ElementsToRemove;
        private ExpressContext m_Context;
        private IWorkflowProgressHandler m_ProgressHandler;

        public ApplicationDistiller(ExpressContext oContext, IWorkflowProgressHandler progressHandler)
        {
            m_ProgressHandler = progressHandler;
            m_Context = oContext;
            m_ConditionEvaluator = JALBERIO.FX.Common.FactoryRepository.GetFactory<IConditionFactory>().CreateEvaluator();
            m_ElementsToRemove = new List<string>();
            m_infoMessages = new List<ElementExtractionInfo>();
        }

        /// <summary>
        /// The order matters: conditions fill the key list that both scans read, and Synchronize
        /// runs only after all removals are recorded.
        /// </summary>
        public DistillingMessages Distill(IApplicationTemplate oAppTemplate)
        {
            ApplicationSynchronizer sychronizer = new ApplicationSynchronizer(oAppTemplate);

            pEvaluateConditions(oAppTemplate.Conditions);

            pScanContainer(sychronizer, oAppTemplate, (IContainerElement)oAppTemplate);

            pScanApplicationProfile(sychronizer, oAppTemplate);
            sychronizer.Synchronize();
            return new DistillingMessages(m_infoMessages);
        }

        /// <summary>
        /// Progress goes from 0 up to below 100 over the conditions; a false condition queues all
        /// of its linked element keys for removal.
        /// </summary>
        private void pEvaluateConditions(IConditionContainer oConditionContainer)
        {
            if (oConditionContainer != null)
            {
                IConditionListEvaluator evaluator = JALBERIO.FX.Common.FactoryRepository.GetFactory<IConditionFactory>().CreatorConditionListEvaluator(oConditionContainer, m_Context.ApplicationTemplate.NetworkProfile.PermanentItems);
                for (int i = 0, count = oConditionContainer.Conditions.Count; i < count; i++)
                {
                    ICondition condition = oConditionContainer.Conditions[i];
                    if (m_ProgressHandler != null)
                        m_ProgressHandler.HandleEvent("Evaluating Condition", i * 100 / count);
                    bool result = evaluator.EvaluateCondition(i);
                    if (result == false)
                    {
                        m_ElementsToRemove.AddRange(condition.LinkedElementKeys);
                    }
                }
            }
        }

        /// <summary>
        /// Extracts network items with listed keys, which get AppPointExtractor, and reports
        /// progress from 85 to 100. Objects queued indirectly are removed at once. The items
        /// themselves are deleted only after the loop, so the collection being enumerated is not
        /// changed.
        /// </summary>
        private void pScanApplicationProfile(ApplicationSynchronizer synchronizer, IApplicationTemplate oAppTemplate)
        {
            List<INetworkItem> lstAppElementsToDelete = new List<INetworkItem>();
            List<ReconnectionInfo> lstReconnectionList = new List<ReconnectionInfo>();
            int count = oAppTemplate.NetworkProfile.NetworkItems.Count;
            int i = 0;
            foreach (var appEl in oAppTemplate.NetworkProfile.NetworkItems)
            {
                i++;
                if (m_ProgressHandler != null)
                {
                    m_ProgressHandler.HandleEvent("", 85 + i * 15 / count);
                }
                if (m_ElementsToRemove.Contains(appEl.Key))
                {
                    AppElementExtractor extractor = pGetElementExtractor(appEl);
                    ElementExtractionInfo info = extractor.ExtractElement(synchronizer, oAppTemplate, appEl);
                    lstReconnectionList.AddRange(extractor.ReconnectionInfo);
                    foreach (IApplicationElement element in extractor.IndirectRemovedObjects)
                    {
                        pRemoveObject(lstReconnectionList, synchronizer, element);
                        info.Messages.Add("Removed Object: " + element.UserName + " in " + ((IApplicationElement)element.Container).UserName);
                    }
                    m_infoMessages.Add(info);
                    lstAppElementsToDelete.Add(appEl);
                }
            }
            foreach (var deleteableEl in lstAppElementsToDelete)
            {
                oAppTemplate.NetworkProfile.RemoveItem(deleteableEl);
                synchronizer.AddRemovedItem(deleteableEl);
            }
            pReconnect(lstReconnectionList);
        }

        /// <summary>
        /// Scans one container, recursing into child containers that are not themselves removed;
        /// children of a removed container are not scanned one by one. Each container reports
        /// progress from 0 to 85 by its own count.
        /// </summary>
        private void pScanContainer(ApplicationSynchronizer synchronizer, IApplicationTemplate oAppTemplate, IContainerElement oContainer)
        {
            List<IApplicationElement> lstAppElementsToDelete = new List<IApplicationElement>();
            List<IApplicationElement> lstChildrenToBeDeleted = new List<IApplicationElement>();
            List<ReconnectionInfo> lstReconnectionList = new List<ReconnectionInfo>();
            int count = oContainer.AppElements.Count;
            int i = 0;
            int childCount = oContainer.AppElements.Count;

            // Enumerates a copy, so extraction changing AppElements cannot disturb the loop.
            foreach (IApplicationElement appEl in oContainer.AppElements.Cast<IApplicationElement>().ToList())
            {
                i++;
                if (m_ProgressHandler != null)
                {
                    m_ProgressHandler.HandleEvent("", i * 85 / count);
                }
                if (m_ElementsToRemove.Contains(appEl.Key))
                {
                    AppElementExtractor extractor = pGetElementExtractor(appEl);
                    ElementExtractionInfo info = extractor.ExtractElement(synchronizer, oAppTemplate, appEl);
                    info.Messages.Add("Removed Object: " + appEl.UserName + " in " + ((IApplicationElement)oContainer).UserName);
                    m_infoMessages.Add(info);
                    lstAppElementsToDelete.Add(appEl);
                    // When every element of a macro is removed, the macro is queued too. Example:
                    // a macro with two listed elements counts 2 to 1 to 0, and the macro is
                    // queued.
                    childCount--;
                    if ((childCount == 0) && (oContainer is JALBERIO.Common.Objects.IMacroObject))
                        lstChildrenToBeDeleted.Add((IApplicationElement)oContainer);
                    lstChildrenToBeDeleted.AddRange(extractor.IndirectRemovedObjects);
                    lstReconnectionList.AddRange(extractor.ReconnectionInfo);
                }
                else if (appEl is IContainerElement)
                {
                    pScanContainer(synchronizer, oAppTemplate, (IContainerElement)appEl);
                }
            }
            // Direct removals run before indirect ones and before reconnecting, so pRemoveObject
            // can prune reconnections that touch removed objects first.
            foreach (IApplicationElement appElement in lstAppElementsToDelete)
            {
                pRemoveObject(lstReconnectionList, synchronizer, appElement);
            }
            pRemoveIndirectObject(lstReconnectionList, synchronizer, oAppTemplate, lstChildrenToBeDeleted);
            pReconnect(lstReconnectionList);
        }

        /// <summary>
        /// Restores links the manipulators requested, adding only targets not already connected.
        /// Each entry needs at least one target that is an object item, since its owner labels the
        /// message.
        /// </summary>
        private void pReconnect(List<ReconnectionInfo> oReconnectionList)
        {
            foreach (ReconnectionInfo info in oReconnectionList)
            {
                ElementExtractionInfo extractInfo = new ElementExtractionInfo((info.Targets[0] as IObjectItem).ContainerObject);
                foreach (ITarget target in info.Targets)
                {
                    if (!(info.Source.Targets.Contains(target)))
                    {
                        info.Source.Targets.Add(target);
                        target.Source = info.Source;
                        extractInfo.Messages.Add("Connected Input: " + GetItemDescription(target as IApplicationItem) + " to " + GetItemDescription(target.Source as IApplicationItem));
                        m_infoMessages.Add(extractInfo);
                    }
                }
            }
        }

        /// <summary>
        /// Removes queued objects in rounds: each extraction may queue more objects, which form the
        /// next round, until a round is empty.
        /// </summary>
        private void pRemoveIndirectObject(List<ReconnectionInfo> oReconnectionList, ApplicationSynchronizer synchronizer, IApplicationTemplate oAppTemplate, List<IApplicationElement> oList)
        {
            if (oList.Count > 0)
            {
                List<IApplicationElement> lstNew = new List<IApplicationElement>();
                foreach (IApplicationElement element in oList)
                {
                    AppElementExtractor extractor = pGetElementExtractor(element);
                    ElementExtractionInfo info = extractor.ExtractElement(synchronizer, oAppTemplate, element);
                    info.Messages.Add("Removed Indirect Object: " + element.UserName);
                    m_infoMessages.Add(info);
                    pRemoveObject(oReconnectionList, synchronizer, element);
                    lstNew.AddRange(extractor.IndirectRemovedObjects);
                }
                pRemoveIndirectObject(oReconnectionList, synchronizer, oAppTemplate, lstNew);
            }
        }

        /// <summary>
        /// Drops pending reconnections into or out of the element, then detaches it and records it.
        /// Any MandatoryUnconnected error keyed to it is withdrawn, since the unconnected input
        /// went away with the object.
        /// </summary>
        private void pRemoveObject(List<ReconnectionInfo> oReconnectionList, ApplicationSynchronizer synchronizer, IApplicationElement oElement)
        {
            if (oReconnectionList != null && oReconnectionList.Count > 0)
            {
                pRemoveReconnectionItem(oElement.Key, oReconnectionList);
            }
            IContainerElement oContainer = oElement.Container;

            if (oElement is JALBERIO.Common.Objects.IHwObject)
            {
                // Hardware objects also have their original channel mapping dropped from the
                // context.
                m_Context.RemoveOriginalChannelMappingObject(oElement.Key);
            }
            oContainer.RemoveInternalObject(oElement);
            synchronizer.AddRemovedElement(oElement);

            foreach(ElementExtractionInfo info in m_infoMessages)
            {
                info.RemoveErrors(eErrorReason.MandatoryUnconnected, oElement.Key);
            }

        }

        /// <summary>
        /// Matches by key prefix with a trailing backslash, so removing "O1" matches "O1\In" but
        /// not "O10\In". An entry whose source is under the object is dropped; otherwise its
        /// matching targets are removed, and the entry is dropped once no targets remain.
        /// </summary>
        private void pRemoveReconnectionItem(string objKey, List<ReconnectionInfo> oReconnectionList)
        {
            List<ReconnectionInfo> lstReconnectionsToBeDeleted = new List<ReconnectionInfo>();
            objKey += "\\";
            foreach (var oInfo in oReconnectionList)
            {
                IApplicationItem source = (IApplicationItem)oInfo.Source;
                if (source.Key.StartsWith(objKey))
                {
                    lstReconnectionsToBeDeleted.Add(oInfo);
                }
                else
                {
                    List<ITarget> oTargetsToBedeleted = new List<ITarget>();
                    foreach (ITarget oTarget in oInfo.Targets)
                    {
                        source = (IApplicationItem)oTarget;
                        if (source.Key.StartsWith(objKey))
                        {
                            oTargetsToBedeleted.Add(oTarget);
                        }
                    }
                    foreach (ITarget oToBeDeleteTarget in oTargetsToBedeleted)
                    {
                        oInfo.Targets.Remove(oToBeDeleteTarget);
                    }
                    if (oInfo.Targets.Count == 0)
                        lstReconnectionsToBeDeleted.Add(oInfo);
                }
            }
            // Removal runs after the scan so the list is not changed while it is being enumerated.
            foreach (ReconnectionInfo oInfo in lstReconnectionsToBeDeleted)
            {
                oReconnectionList.Remove(oInfo);
            }
        }

        /// <summary>
        /// Returns a new instance per call, so each extractor's indirect-removal and reconnection
        /// lists start empty.
        /// </summary>
        private AppElementExtractor pGetElementExtractor(object oElement)
        {
            AppElementExtractor oRetVal = null;
            if (oElement is INetworkItem)
            {
                oRetVal = new AppPointExtractor();
            }
            else
            {
                oRetVal = new AppObjectExtractor();
            }
            return oRetVal;
        }

        /// <summary>
        /// Builds a label from the category plus the item's complete name. A category not listed
        /// gives an empty label, so the result starts with a space.
        /// </summary>
        public static object GetItemDescription(IApplicationItem oApplicationItem)
        {
            string sDesc = "";
            switch (oApplicationItem.ItemCategory)
            {
                case eItemCategory.VolatileInput:
                    if (oApplicationItem.Direction == eDirection.Input)
                        sDesc = "Volatile Input";
                    else
                        sDesc = "Volatile Ouput";
                    break;
                case eItemCategory.PermanentInput:
                    sDesc = "Permanent Input";
                    break;
                case eItemCategory.DeviceInput:
                case eItemCategory.DeviceOutput:
                    if (oApplicationItem.Direction == eDirection.Input)
                        sDesc = "Device Input";
                    else
                        sDesc = "Device Ouput";
                    break;
                case eItemCategory.PermanentDeviceInput:
                    sDesc = "Permanent Dev. Input";
                    break;
                case eItemCategory.Attribute:
                    sDesc = "Attrinute";
                    break;
                case eItemCategory.Input:
                    sDesc = "Input";
                    break;
                case eItemCategory.Output:
                    sDesc = "Output";
                    break;
                default:
                    break;
            }
            return sDesc + " " + oApplicationItem.CompleteName;
        }
    }
}
