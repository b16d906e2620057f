/*
 * Replaces the hardware objects assigned to the selected IOM modules with IOM devices, IOM objects
 * and virtual IOM objects, either for real in the application template or as a dry-run preview.
 * Each IOM model in the context's SelectedDeviceIOM gets a device, a free local-bus address, a set
 * of IOM objects, and one virtual object per mapped channel that takes over the original object's
 * key, attributes and links. With modifyApplication true, the devices and objects are added to the
 * first device application and the originals are extracted and removed. With it false, the lists
 * of created and replaced objects feed a memory estimate that subtracts replaced objects' firmware
 * sizes and adds IOMFakeCompiler's estimates, with the context saved and restored around the run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Application;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.IOM
{
    public class IOMDirector
    {
        /// <summary>
        /// Target template; every addition goes into DeviceApplications[0], so a first device
        /// application must exist.
        /// </summary>
        private IApplicationTemplate m_Application;
        private HwObjectsContainer m_HwObjectsContainer;
        private ExpressContext m_Context;

        public IOMDirector(ExpressContext oContext)
        {
            m_Context = oContext;
            m_Application = oContext.ApplicationTemplate;
            m_HwObjectsContainer = oContext.HwObjectContainer;
        }

        public void CreateIOMObjetsInApplication()
        {
            pCreateIOMObjetsInApplication(true);
        }

        public PreviewInfo CreateIOMObjetsForPreview()
        {
            return pCreateIOMObjetsInApplication(false);
        }

        /// <summary>
        /// Net memory change for placing devIOM: each CDB/DDB/SDB field is the sum over created IOM
        /// objects minus the sum over replaced objects, so fields can be negative.
        /// CalculateMemoryUsage assigns only CDB and DDB, so created objects add nothing to SDB.
        /// </summary>
        public MemorySpace CalculateIOMsMemoryUsagePreview(DeviceIOMCouple devIOM)
        {
            MemorySpace calculation = new MemorySpace();
            //simulate Iom placing

            ChannelsDeployer deployer = new ChannelsDeployer(m_Context);
            // The memento is stored before SelectedDeviceIOM and the channels are changed, so that
            // Restore at the end puts the context back as it was before this preview.
            ChannelsDeployer.Memento m = new ChannelsDeployer.Memento();
            m.Store(m_Context);
            m_Context.SelectedDeviceIOM = devIOM;
            // Channels are reset, deployed and the inner IOM structure built so that the preview
            // reads the models for devIOM instead of the current selection.
            deployer.ResetDestinationDIChannels();
            deployer.DeployChannels();
            deployer.CreateInnerIOMStructure();
            PreviewInfo info = CreateIOMObjetsForPreview();
            IOMFakeCompiler oComp = new IOMFakeCompiler();
            foreach (IHwObject o in info.ReplacedObjects)
            {
                MemorySpace memUsage = oComp.GetObjectSaving(o);
                calculation.CDB -= memUsage.CDB;
                calculation.DDB -= memUsage.DDB;
                calculation.SDB -= memUsage.SDB;
            }

            foreach (IIOMObject o in info.CreatedIOMObjects)
            {
                MemorySpace memUsage = oComp.CalculateMemoryUsage(o);
                calculation.CDB += memUsage.CDB;
                calculation.DDB += memUsage.DDB;
                calculation.SDB += memUsage.SDB;
            }

            m.Restore(m_Context);

            return calculation;
        }

        /// <summary>
        /// Loops over the IOM models of the selected device; usedAddress is shared across
        /// iterations so that two new IOMs never get the same address. In preview mode the
        /// application lists are left alone, but the virtual objects still receive sources and
        /// targets, and each model still gets its related device set.
        /// </summary>
        private PreviewInfo pCreateIOMObjetsInApplication(bool modifyApplication)
        {
            PreviewInfo result = new PreviewInfo();
            List<int> usedAddress = new List<int>();
            List<IIOMObject> createdIOMObjects = new List<IIOMObject>();
            List<IHwObject> replacedObjects = new List<IHwObject>();

            for (int i = 0; i < m_Context.SelectedDeviceIOM.NumberOfIOM; i++)
            {
                List<IIOMObject> iomObjects = new List<IIOMObject>();
                IOMApplicationModel oModel = m_Context.SelectedDeviceIOM.IOMs[i];

                //1. Creation of IOM
                IIOMDevice oIOMDevice = pCreateIOMDevice(i, m_Context.SelectedDeviceIOM.IOMs[i], modifyApplication);

                //2. Set the Local Bus Device Address
                pSetFreeAdress(oIOMDevice, usedAddress);

                //3. creation of IOM Objects
                iomObjects = pCreateIOMObjects(oIOMDevice, oModel);

                // Created objects are collected over all IOMs so that keys can be numbered
                // consecutively once every device has been built.
                createdIOMObjects.AddRange(iomObjects);

                //4. create and replace virtual IOM Objects
                replacedObjects.AddRange(pCreateVirtualIOMObjects(iomObjects, oIOMDevice, oModel, modifyApplication));
            }
            if (modifyApplication)
            {
                // Example: if the highest existing key index is 12, the first new IOM object gets
                // key "D1/O13" and ExecOrderWeight 1013, the next "D1/O14" and 1014.
                int freeObjectKeyIndex = pGetFreeObjectKeyIndex();
                foreach (IIOMObject oIOMObject in createdIOMObjects)
                {
                    oIOMObject.ExecOrderWeight = 1000 + freeObjectKeyIndex;
                    oIOMObject.Key = "D1/O" + freeObjectKeyIndex;
                    freeObjectKeyIndex++;
                    m_Application.DeviceApplications[0].AppObjects.Add(oIOMObject);
                }
            }

            result.CreatedIOMObjects = new ReadOnlyList<IIOMObject>(createdIOMObjects);
            result.ReplacedObjects = new ReadOnlyList<IHwObject>(replacedObjects);
            return result;
        }

        /// <summary>
        /// Returns one more than the largest numeric key suffix among the first application's
        /// objects, or 2 when none is larger than 1. The suffix starts two characters after the
        /// last '/', so "D1/O17" yields 17; a suffix that is not an integer makes int.Parse throw.
        /// </summary>
        private int pGetFreeObjectKeyIndex()
        {
            int freeKeyIndex = 1;
            foreach (IAppObject app in m_Application.DeviceApplications[0].AppObjects)
            {
                string key = app.Key;
                key = key.Substring(key.LastIndexOf('/') + 2);
                int keyIndex = int.Parse(key);
                if (keyIndex > freeKeyIndex)
                {
                    freeKeyIndex = keyIndex;
                }
            }
            return freeKeyIndex + 1;
        }

        /// <summary>
        /// Picks the lowest address from 3 upward that is neither already handed out in this run
        /// nor held by a local bus device of the root. Example: with root devices at 3 and 4 and
        /// usedAddress empty, the IOM gets 5.
        /// </summary>
        private void pSetFreeAdress(IIOMDevice oIOMDevice, List<int> usedAddress)
        {
            INetworkStructure oNetStructure = m_Application.NetworkStructure;
            INetworkFXDevice oRoot = oNetStructure.RootDevice;

            int address = 3;

            while (usedAddress.Contains(address) || oRoot.LocalBusDevices.Find(d => d.Address == address) != null)
                address++;

            oIOMDevice.Address = address;
            usedAddress.Add(address);
        }

        /// <summary>
        /// Builds one virtual object per channel of the model and puts it inside an IOM object,
        /// eight channels per IOM object: channels 0 to 7 go to currentIOMObjects[0], 8 to 15 to
        /// [1], and so on. There must therefore be at least one IOM object per started group of
        /// eight.
        /// </summary>
        private List<IHwObject> pCreateVirtualIOMObjects(List<IIOMObject> currentIOMObjects, IIOMDevice oIOMDevice, IOMApplicationModel oIOMModel, bool modifyApplication)
        {
            List<IHwObject> replacedObjects = new List<IHwObject>();
            IObjectFactory objFact = FactoryRepository.GetFactory<IObjectFactory>();

            Dictionary<eObjectType, int> IOMObjectUIPageIndices = new Dictionary<eObjectType, int>();
            IOMObjectUIPageIndices.Add(eObjectType.AI, 1);
            IOMObjectUIPageIndices.Add(eObjectType.AO, 1);
            IOMObjectUIPageIndices.Add(eObjectType.DI, 1);
            IOMObjectUIPageIndices.Add(eObjectType.DO, 1);
            IOMObjectUIPageIndices.Add(eObjectType.UI, 1);

            eObjectType swType;
            int index = 0;
            IIOMObject oIOMObject = null;
            for (int i = 0; i < oIOMModel.IOMObjects.Count; i++)
            {
                if (i % 8 == 0)
                {
                    oIOMObject = currentIOMObjects[index++];
                }
                BaseHwObj oHwObject = oIOMModel.IOMObjects[i];
                swType = oHwObject.IOMPhysicalDestinationChannel;
                // The virtual object's id is the destination channel's string form followed by the
                // mapped channel number.
                int channel = oHwObject.GetChannel(oHwObject.MappedChannelIndex);
                string swId = oHwObject.IOMDestinationChannel.ToString() + channel;
                IOMObjectUIPageIndices[swType]++;
                IIOMVirtualObject oIOMVirtualObj;
                oIOMVirtualObj = objFact.CreateIOMVirtualObject(oIOMDevice, oHwObject.IOMEquivalentObject.SwId.ToUpper(), swId);
                oIOMVirtualObj.IOMChannel = channel;
                oIOMVirtualObj.UserName = "IOM " + oHwObject.WrappedObject.UserName;
                oIOMObject.InnerObjects.Add(oIOMVirtualObj);
                replacedObjects.Add(oHwObject.WrappedObject);
                // The original wrapped object is recorded before replacement so the caller can
                // subtract its memory or report it.
                pReplaceObject(oHwObject.WrappedObject, oIOMVirtualObj, modifyApplication);
            }
            return replacedObjects;
        }

        /// <summary>
        /// Makes the virtual object stand in for the original: same location, key and execution
        /// order, matching attribute values, and the same incoming and outgoing links. Only with
        /// modifyApplication are the other ends of links rewired and the original removed;
        /// otherwise only the virtual object's own links change.
        /// </summary>
        private void pReplaceObject(IHwObject originalHwObject, IIOMVirtualObject oIOMVirtualObj, bool modifyApplication)
        {
            IContainerElement originalHwObjectContainer = ((IApplicationElement)originalHwObject).Container;
            ((ICanvasElement)oIOMVirtualObj).Location = ((ICanvasElement)originalHwObject).Location;
            oIOMVirtualObj.Key = originalHwObject.Key;
            oIOMVirtualObj.ExecOrder = originalHwObject.ExecOrder;
            oIOMVirtualObj.ExecOrderWeight = originalHwObject.ExecOrderWeight;

            foreach (IAttribute oAttribute in oIOMVirtualObj.Attributes)
            {
                // Attributes match by name, except that the virtual "Setup" attribute matches
                // whichever attribute is the original's first setup attribute.
                IAttribute oOriginalAttribute = originalHwObject.Attributes.Find(a => (a.Name == oAttribute.Name
                    && oAttribute.Name != "Setup") || (oAttribute.Name == "Setup"
                    && originalHwObject.SetupAttribute[0] != null
                    && a.Name == originalHwObject.SetupAttribute[0].Name));
                
                // Special cases take priority; otherwise the original value is copied, or the
                // attribute is reset to default when the original has no match and the attribute
                // has a type.
                if (!pManageSpecialCase(oIOMVirtualObj, oAttribute, originalHwObject, oOriginalAttribute))
                {
                    if (oOriginalAttribute != null)
                        oAttribute.Value = oOriginalAttribute.Value;
                    else
                    {
                        if (oAttribute.Type != null)
                            oAttribute.ResetToDefault();
                    }
                }
            }

            foreach (IInput oInput in oIOMVirtualObj.Inputs)
            {
                IInput oOriginalInput = originalHwObject.Inputs.Find(a => a.Name == oInput.Name);
                if (oOriginalInput != null)
                {
                    // The input reuses the original's source; the source lists the new input as a
                    // target only in a real run, so a preview leaves the source untouched.
                    ISource originalSource = ((ITarget)oOriginalInput).Source;
                    if (originalSource != null)
                    {
                        if (modifyApplication)
                            originalSource.Targets.Add((ITarget)oInput);
                        ((ITarget)oInput).Source = originalSource;
                    }
                }
            }

            foreach (IOutput oOutput in oIOMVirtualObj.Outputs)
            {
                IOutput oOriginalOutput = originalHwObject.Outputs.Find(a => a.Name == oOutput.Name);
                if (oOriginalOutput != null)
                {
                    // Every target of the original output is also added to the new output; in a
                    // real run each target's Source points at the new output, and the original's
                    // target list is then emptied.
                    foreach (ITarget oTarget in ((ISource)oOriginalOutput).Targets)
                    {
                        ((ISource)oOutput).Targets.Add(oTarget);
                        if (modifyApplication)
                            oTarget.Source = (ISource)oOutput;
                    }
                    //Bug Fix for "Couple" objects, the Targets are double
                    if (modifyApplication)
                        ((ISource)oOriginalOutput).Targets.Clear();
                    oOutput.IsUIVisible = oOriginalOutput.IsUIVisible;
                }
            }

            if (modifyApplication)
            {
                // Sposta l'oggetto all'interno del contenitore dell'oggetto originale
                originalHwObjectContainer.AddInternalObject((IApplicationElement)oIOMVirtualObj);
                // The original is extracted through a synchronizer whose Synchronize does nothing,
                // and only then removed from its container, after the virtual object has been
                // added to that container.
                AppObjectExtractor extractor = new AppObjectExtractor();
                ApplicationSynchronizer oAppSync = new IOMFakeApplicationSynchronizer(m_Application);                
                extractor.ExtractElement(oAppSync, m_Application, (IApplicationElement)originalHwObject);
                originalHwObjectContainer.RemoveInternalObject((IApplicationElement)originalHwObject);                    
            }      
        }

        /// <summary>
        /// ApplicationSynchronizer whose Synchronize is empty, so extraction via AppObjectExtractor
        /// triggers no synchronization.
        /// </summary>
        private class IOMFakeApplicationSynchronizer : ApplicationSynchronizer
        {
            public IOMFakeApplicationSynchronizer(IApplicationTemplate oApp)
                : base(oApp)
            {
            }
            public override void Synchronize()
            {

            }
        }

        /// <summary>
        /// Returns true when the attribute was set here, so that pReplaceObject skips its generic
        /// copy. For an IOM AO OverrideGroup the original's numeric value is kept only if the enum
        /// has a state for it: an original value of 5 with no state 5 resets the attribute to
        /// default. For an input counter's FilterMode, the value comes from the original's "Filter"
        /// attribute.
        /// </summary>
        private bool pManageSpecialCase(IIOMVirtualObject oIOMVirtualObj, IAttribute oVirtualAttribute,
            IHwObject originalHwObject, IAttribute oOriginalAttribute)
        {
            bool managed = false;
            if (oIOMVirtualObj.SwID == "O_IOM_AO_ID" 
                && oVirtualAttribute.Name == "OverrideGroup")
            {
                managed = true;
                IEnumType oEnumType = (IEnumType)oVirtualAttribute.Type;
                INumericValue oEnumValue = (INumericValue)oOriginalAttribute.Value;
                int val = (int)oEnumValue.ToNumeric();
                if (oEnumType.States.GetStateByValue(val) != null)
                    oVirtualAttribute.Value = oVirtualAttribute.Type.CreateValue(val);
                else
                    oVirtualAttribute.ResetToDefault();
            }
            else if (oIOMVirtualObj.SwID == "O_INPCNTX_ID"
                && oVirtualAttribute.Name == "FilterMode")
            {
                oOriginalAttribute = originalHwObject.Attributes.Find(a => a.Name == "Filter");
                oVirtualAttribute.Value = oOriginalAttribute.Value;
                managed = true;
            }
            return managed;
        }

        /// <summary>
        /// Creates the IOM objects numbered 1 to NumberOfIOMObjects on the device; they are added
        /// to the application later, after keys are assigned.
        /// </summary>
        private List<IIOMObject> pCreateIOMObjects(IIOMDevice oIOMDevice, IOMApplicationModel oIOMModel)
        {
            IObjectFactory objFact = FactoryRepository.GetFactory<IObjectFactory>();
            List<IIOMObject> oMyAppObjList = new List<IIOMObject>();

            for (int i = 1; i <= oIOMModel.NumberOfIOMObjects; i++)
            {
                IIOMObject oIOMObj = objFact.CreateIOMObject(oIOMDevice, i);
                oMyAppObjList.Add(oIOMObj);
            }

            return oMyAppObjList;
        }

        private IIOMDevice pCreateIOMDevice(int index, IOMApplicationModel oModel, bool modifyApplication)
        {
            IDeviceFactory devFactory = FactoryRepository.GetFactory<IDeviceFactory>();
            // Device name is the model plus a 1-based position, so index 0 becomes "<model> #1".
            IIOMDevice oIOMDevice = devFactory.CreateIOMDevice((oModel.IOM.Model + " #" + (index + 1)), oModel.IOM);
            // The model is linked to the device even in preview mode; only the addition to the
            // application's IOM list depends on modifyApplication.
            oModel.SetRelatedDevice(oIOMDevice);
            if (modifyApplication)
                m_Application.DeviceApplications[0].IOMs.Add(oIOMDevice);
            return oIOMDevice;
        }

        /// <summary>
        /// Result of one run: the original objects that virtual objects replaced, and the IOM
        /// objects created.
        /// </summary>
        public struct PreviewInfo
        {
            public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IHwObject> ReplacedObjects;
            public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IIOMObject> CreatedIOMObjects;
        }
    }
}
