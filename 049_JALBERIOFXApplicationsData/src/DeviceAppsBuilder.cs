/*
 * Builds the device applications of an application file from parser callbacks, together with their
 * profile items, objects, macros, gateway and PLC objects, continuations and labels. The parser
 * gets back opaque handles that box the created elements, and passes them in again to say where
 * each later item belongs. Links are only queued while parsing. ParsingCompletedEventHandler
 * resolves each link end, either by key through a lazily built dictionary that each element or
 * item addition invalidates, or by position within a container. The gateway devices must already
 * be built when AddGatewayObject runs, and the network profile is read when links are resolved.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;

using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Drawing;

using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Drawing;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Builds the device applications of an application file: the devices, their profiles, the
    /// application objects and macros inside them, continuations and labels. Links are queued while
    /// parsing and connected when the parser signals ParsingCompletedEventHandler, once every item
    /// they name exists.
    /// </summary>
    public class DeviceAppsBuilder : UnknownBuilder, IDeviceAppsBuilder
    {
        #region Definitions

        // Index-based link keys are "type|index|subindex": network variables and configuration
        // parameters are found by their position in the network profile, element inputs and
        // outputs by the position of the element in the container and of the item in the element.
        // Links inside a macro carry no type: they leave an output and enter an input.
        private const string K_NV_ID = "2";
        private const string K_CP_ID = "3";
        private const string K_OBJ_INP_ID = "7";
        private const string K_OBJ_OUT_ID = "8";
        /// <summary>
        /// A key containing this separator is always sent to pResolveIndexKey, never to the key
        /// dictionary.
        /// </summary>
        private const char K_INDEX_KEY_SEPARATOR = '|';

        /// <summary>
        /// One queued link, kept until ParsingCompletedEventHandler runs. Container is set only by
        /// AddIndexBaseLink and scopes the element positions; a null Container with an index key
        /// counts the device applications themselves. GraphicPath is null for attribute links.
        /// </summary>
        private class LinkRequest
        {
            public IContainerElement Container;
            public string SourceKey;
            public string TargetKey;
            public IGraphicPath GraphicPath;
            public bool IndexBased;
        }

        #endregion

        #region Fields

        /// <summary>
        /// The factories are fetched once from FactoryRepository. They are protected, so derived
        /// builders can use them, as _doCreateDevice does with the device factory.
        /// </summary>
        protected IDeviceFactory m_oDeviceFactory;
        protected IApplicationFactory m_oApplicationFactory;
        protected IObjectFactory m_oObjectFactory;
        protected IProfileFactory m_oProfileFactory;

        /// <summary>
        /// Device applications in the order they were added; index keys resolved without a
        /// container count positions in this list.
        /// </summary>
        private List<IDeviceApplication> m_oDeviceApps;
        /// <summary>
        /// Continuations placed at builder level, used by pGetContinuations when a container handle
        /// boxes nothing.
        /// </summary>
        private IContinuations m_oContinuations;
        /// <summary>
        /// Labels added without a container land here and are returned by GetGraphicObjects.
        /// </summary>
        private IList<IGraphicObject> m_oGraphicObjects;
        /// <summary>
        /// Pending links, emptied after ParsingCompletedEventHandler processes them.
        /// </summary>
        private List<LinkRequest> m_oLinkRequests;
        /// <summary>
        /// The key-to-item cache built by pGetItemsByKey. Null means stale, and each method that
        /// adds or updates elements or items sets it back to null.
        /// </summary>
        private Dictionary<string, IApplicationItem> m_oDictItems;

        #endregion

        #region Constructors

        public DeviceAppsBuilder()
        {
            pInitialize();
        }

        public DeviceAppsBuilder(ICompositeBuilder oCompositeBuilder)
            : base(oCompositeBuilder)
        {
            pInitialize();
        }

        /// <summary>
        /// Runs from both constructors, so the factories and empty result lists exist before the
        /// first parser callback.
        /// </summary>
        private void pInitialize()
        {
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
            m_oApplicationFactory = FactoryRepository.GetFactory<IApplicationFactory>();
            m_oObjectFactory = FactoryRepository.GetFactory<IObjectFactory>();
            m_oProfileFactory = FactoryRepository.GetFactory<IProfileFactory>();

            m_oDeviceApps = new List<IDeviceApplication>();
            m_oContinuations = new Continuations();
            m_oGraphicObjects = new List<IGraphicObject>();
            m_oLinkRequests = new List<LinkRequest>();
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Creates the device of a device application with its full definition.
        /// </summary>
        protected virtual IDevice _doCreateDevice(string deviceName, string fwVer)
        {
            return m_oDeviceFactory.CreateDevice(deviceName, fwVer);
        }

        #endregion

        #region IDeviceAppsBuilder Members

        /// <summary>
        /// Creates the device from its ID and firmware version, wraps it in a device application
        /// with the given address and canvas location, and appends it to the result list. The
        /// returned handle serves as the container handle for the application's items and objects.
        /// </summary>
        public IHandle<IContainerElement> AddDeviceApp(string strKey, string strUserName, string strDescription, string strDeviceID, string strFWVer, int nN2Adress, GraphicPoint oCanvasLocation)
        {
            IDevice oDevice = _doCreateDevice(strDeviceID, strFWVer);
            IDeviceApplication oDeviceApp = m_oApplicationFactory.CreateDeviceApplication(strKey, strUserName, strDescription, oDevice);
            oDeviceApp.N2Address = nN2Adress;
            pSetLocation(oDeviceApp, oCanvasLocation);

            m_oDeviceApps.Add(oDeviceApp);
            // The new application's items are not in the key cache yet, so the cache is dropped
            // and rebuilt on the next key lookup.
            m_oDictItems = null;

            // The cast requires the factory's device application to also implement
            // IContainerElement; otherwise it throws InvalidCastException.
            return new Handle<IContainerElement>() { BoxedObject = (IContainerElement)oDeviceApp };
        }

        public IHandle<IApplicationItem> AddDeviceItem(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, eDirection Direction, bool bPermanent, IType oType, IValue oValue, bool bIsDisplayble, GraphicPoint oCanvasLocation, int nPresentationOrder)
        {
            IContainerElement oContainer = pGetObject(oHandleContainer);

            // Each side of the device profile is numbered in the order its items are read, which
            // is the order the index-based links count them.
            short nPositionIndex = (short)((Direction == eDirection.Output) ? oContainer.Outputs.Count : oContainer.Inputs.Count);

            // The permanent flag selects permanent or volatile storage for the new item.
            IDeviceItem oItem = m_oProfileFactory.CreateDeviceItem(bPermanent ? eStorageType.Permanent : eStorageType.Volatile, strItemName, oType, Direction);
            oItem.Key = strItemKey;
            // A null value leaves the value the factory gave the item.
            if (oValue != null)
            {
                oItem.Value = oValue;
            }
            oItem.IsUIVisible = bIsDisplayble;
            // The count is taken before AddInterfacePoint, so the first output gets 0 and the
            // third output gets 2. Inputs and outputs are numbered independently.
            oItem.PositionIndex = nPositionIndex;
            pSetLocation(oItem, oCanvasLocation);
            pSetPresentationOrder(oItem, nPresentationOrder);

            oContainer.AddInterfacePoint(oItem);
            m_oDictItems = null;

            return new Handle<IApplicationItem>() { BoxedObject = oItem };
        }

        /// <summary>
        /// The object is created for the device of the device application above the container,
        /// found by walking up Container links in pGetDevice.
        /// </summary>
        public IHandle<IApplicationElement> AddAppObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, string strSwID, string strObjectKey, string strUserName, GraphicPoint oCanvasLocation)
        {
            IContainerElement oContainer = pGetObject(oHandleContainer);
            IAppObject oAppObject = m_oObjectFactory.CreateAppObject(strSwID, pGetDevice(oContainer));

            return pAddObject(oContainer, oAppObject, nExecOrderWeight, strObjectKey, strUserName, oCanvasLocation);
        }

        /// <summary>
        /// A macro is both an object in its container and a container itself. Its own handle is
        /// therefore returned as IContainerElement for adding its interface points and inner
        /// objects, and the handle from pAddObject is discarded.
        /// </summary>
        public IHandle<IContainerElement> AddMacroObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, string strSwID, string strObjectKey, string strUserName, GraphicPoint oCanvasLocation)
        {
            IContainerElement oContainer = pGetObject(oHandleContainer);
            IMacroObject oMacroObject = m_oObjectFactory.CreateMacro(strUserName);

            pAddObject(oContainer, oMacroObject, nExecOrderWeight, strObjectKey, strUserName, oCanvasLocation);

            return new Handle<IContainerElement>() { BoxedObject = (IContainerElement)oMacroObject };
        }

        public IHandle<IApplicationElement> AddGatewayObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, string strObjectKey, string strUserName, GraphicPoint oCanvasLocation, string strGwDeviceKey, int nGwObjectID)
        {
            IContainerElement oContainer = pGetObject(oHandleContainer);

            // The gateway devices are parsed before the device applications.
            IGatewayDevice oGatewayDevice = null;
            // The gateway devices come from the sibling gateway builder. With no such builder or
            // no result, nothing matches and the exception below is thrown.
            IGatewayDevicesBuilder oGwDevicesBuilder = ((IUnknownBuilder)this).QueryInterface<IGatewayDevicesBuilder>();
            if (oGwDevicesBuilder != null && oGwDevicesBuilder.GetResult() != null)
            {
                foreach (IGatewayDevice oGwDevice in oGwDevicesBuilder.GetResult())
                {
                    // The key match is exact, and the first matching device wins.
                    if (oGwDevice.Key == strGwDeviceKey)
                    {
                        oGatewayDevice = oGwDevice;
                        break;
                    }
                }
            }
            if (oGatewayDevice == null)
            {
                // An unknown gateway key stops the load with a plain Exception instead of leaving
                // the object out.
                throw new Exception("DeviceAppsBuilder.AddGatewayObject() - Gateway device \"" + strGwDeviceKey + "\" not found");
            }

            // The gateway object starts empty, identified by its device and object ID; its content
            // is not set here.
            IGwObject oGwObject = m_oObjectFactory.CreateEmptyGatewayObject(oGatewayDevice, nGwObjectID);

            return pAddObject(oContainer, oGwObject, nExecOrderWeight, strObjectKey, strUserName, oCanvasLocation);
        }

        public IHandle<IApplicationElement> AddPLCObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, ePLCType PLCType, string strObjectKey, string strUserName, GraphicPoint oCanvasLocation)
        {
            IContainerElement oContainer = pGetObject(oHandleContainer);
            // PLC objects are created from their type alone; UpdatePLCObject later fills them from
            // the XML.
            IPLCObject oPLCObject = m_oObjectFactory.CreatePLCObject(PLCType);

            return pAddObject(oContainer, oPLCObject, nExecOrderWeight, strObjectKey, strUserName, oCanvasLocation);
        }

        public void UpdatePLCObject(IHandle<IApplicationElement> oHandleElement, XmlNode oXmlNode)
        {
            // The element must be a PLC object or the cast throws. The factory may change its
            // items from the XML, so the key cache is dropped.
            m_oObjectFactory.UpdatePLCObject((IPLCObject)pGetObject(oHandleElement), oXmlNode);
            m_oDictItems = null;
        }

        public void UpdateXtXpObject(IHandle<IApplicationElement> oHandleElement, XmlNode oXmlNode)
        {
            // Same as UpdatePLCObject: the cast requires an XtXp object, and the cache is dropped
            // because the items may change.
            m_oObjectFactory.UpdateXtXpObject((IXtXpObject)pGetObject(oHandleElement), oXmlNode);
            m_oDictItems = null;
        }

        public IHandle<IApplicationItem> AddMacroInput(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, string strForcedTypeID, GraphicPoint oCanvasLocation, int nPresentationOrder)
        {
            IType oType = null;
            // An empty forced type ID leaves the input untyped (null); otherwise TypeBuilder
            // builds the type from the ID.
            if (!string.IsNullOrEmpty(strForcedTypeID))
            {
                oType = TypeBuilder.GetInstance().Build(strForcedTypeID);
            }

            IInput oInput = m_oObjectFactory.CreateMacroInput(strItemKey, strItemName, oType);
            return pAddInterfacePoint(oHandleContainer, oInput, oCanvasLocation, nPresentationOrder);
        }

        public IHandle<IApplicationItem> AddMacroAttribute(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, GraphicPoint oCanvasLocation)
        {
            IMacroAttribute oAttribute = m_oObjectFactory.CreateMacroAttribute(strItemKey, strItemName);
            // Attributes always get presentation order 0.
            return pAddInterfacePoint(oHandleContainer, oAttribute, oCanvasLocation, 0);
        }

        public IHandle<IApplicationItem> AddMacroOutput(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, GraphicPoint oCanvasLocation, int nPresentationOrder)
        {
            // Macro outputs are created with no type.
            IOutput oOutput = m_oObjectFactory.CreateMacroOutput(strItemKey, strItemName, null);
            return pAddInterfacePoint(oHandleContainer, oOutput, oCanvasLocation, nPresentationOrder);
        }

        public void UpdateOutput(IHandle<IApplicationElement> oHandleElement, string strItemKey, bool bIsDisplayable)
        {
            IApplicationElement oElement = pGetObject(oHandleElement);
            // The output is looked up by key, and an unknown key is ignored. Only an output that
            // is an IInternalItem takes the visibility flag.
            IInternalItem oOutput = pFindItem(oElement.Outputs, strItemKey, true) as IInternalItem;
            if (oOutput != null)
            {
                oOutput.IsUIVisible = bIsDisplayable;
            }
        }

        public void UpdateAttribute(IHandle<IApplicationElement> oHandleElement, string strAttribName, string strValue)
        {
            IApplicationElement oElement = pGetObject(oHandleElement);
            // Attributes are matched by name, not by key.
            IApplicationItem oAttribute = pFindItem(oElement.Attributes, strAttribName, false);
            if (oAttribute == null)
            {
                return;
            }

            // A macro attribute parses the string itself. Any other attribute gets a value created
            // by its type, and an untyped attribute is left unchanged.
            IMacroAttribute oMacroAttribute = oAttribute as IMacroAttribute;
            if (oMacroAttribute != null)
            {
                oMacroAttribute.SetValue(strValue);
            }
            else if (oAttribute.Type != null)
            {
                oAttribute.Value = oAttribute.Type.CreateValue(strValue);
            }
        }

        public void AddLink(string strSourceKey, string strTargetKey, IGraphicPath oGraphicPath)
        {
            // The link is only queued; neither key is checked until parsing completes.
            m_oLinkRequests.Add(new LinkRequest() { SourceKey = strSourceKey, TargetKey = strTargetKey, GraphicPath = oGraphicPath });
        }

        public void AddAttributeLink(string strSourceKey, string strTargetKey)
        {
            // Attribute links carry no graphic path.
            m_oLinkRequests.Add(new LinkRequest() { SourceKey = strSourceKey, TargetKey = strTargetKey });
        }

        public void AddIndexBaseLink(IHandle<IContainerElement> oHandleContainer, string strSourceKey, string strTargetKey, IGraphicPath oGraphicPath)
        {
            // The container is captured now, but positions inside it are counted when parsing
            // completes, after all its elements exist.
            m_oLinkRequests.Add(new LinkRequest() { Container = pGetObject(oHandleContainer), SourceKey = strSourceKey, TargetKey = strTargetKey, GraphicPath = oGraphicPath, IndexBased = true });
        }

        /// <summary>
        /// Connects the queued links. An end that names no item leaves the link out, as the
        /// application file may name items the current device or object definitions no longer
        /// hold.
        /// </summary>
        public void ParsingCompletedEventHandler()
        {
            // Requests run in queue order. For example, key "8|1|0" in a container becomes the
            // first output of the container's second element, while a key without '|' is looked up
            // in the item dictionary.
            foreach (LinkRequest oRequest in m_oLinkRequests)
            {
                // bSource matters only for untyped index keys, where it chooses outputs for
                // sources and inputs for targets.
                ISource oSource = pResolveItem(oRequest.Container, oRequest.SourceKey, true) as ISource;
                ITarget oTarget = pResolveItem(oRequest.Container, oRequest.TargetKey, false) as ITarget;

                // If either end does not resolve, or resolves to an item that is not an ISource or
                // ITarget, the cast gives null and the link is dropped.
                if (oSource != null && oTarget != null)
                {
                    new Connection(oSource, oTarget).Restore();

                    IGraphicTarget oGraphicTarget = oTarget as IGraphicTarget;
                    // A null or empty path keeps the target's existing path.
                    if (oGraphicTarget != null && oRequest.GraphicPath != null && oRequest.GraphicPath.Points.Count > 0)
                    {
                        oGraphicTarget.PathToSource = oRequest.GraphicPath;
                    }
                }
            }
            // Because the queue is cleared, a second call connects nothing again.
            m_oLinkRequests.Clear();
        }

        public IHandle<IContinuationMaster> AddContinuationMaster(IHandle<IContainerElement> oHandleContainer, string strContName, string strContKey, GraphicPoint oCanvasLocation, IGraphicPath oExtraPoints)
        {
            // A null container handle puts the continuation in the builder-level list instead of a
            // container's.
            IContinuations oContinuations = pGetContinuations(pGetObject(oHandleContainer));

            IContinuation oContinuation = new Continuation(strContKey, strContName);
            oContinuation.Master.Location = oCanvasLocation;
            oContinuation.Master.PathToSource = oExtraPoints;
            oContinuations.Add(oContinuation);

            return new Handle<IContinuationMaster>() { BoxedObject = oContinuation.Master };
        }

        public IHandle<IContinuationSlave> AddContinuationSlave(IHandle<IContainerElement> oHandleContainer, string strContKey, GraphicPoint oCanvasLocation)
        {
            IContinuations oContinuations = pGetContinuations(pGetObject(oHandleContainer));

            IContinuation oContinuation = null;
            // The continuation is found by Id in the same container's list. The master must
            // therefore be added earlier in the same container, or an Exception stops the load.
            foreach (IContinuation oCont in oContinuations)
            {
                if (oCont.Id == strContKey)
                {
                    oContinuation = oCont;
                    break;
                }
            }
            if (oContinuation == null)
            {
                throw new Exception("DeviceAppsBuilder.AddContinuationSlave() - Continuation \"" + strContKey + "\" not found");
            }

            // The continuation creates the slave, which is then added back to that continuation.
            IContinuationSlave oSlave = oContinuation.CreateContinuationSlave();
            oSlave.Location = oCanvasLocation;
            oContinuation.AddContinuationSlave(oSlave);

            return new Handle<IContinuationSlave>() { BoxedObject = oSlave };
        }

        /// <summary>
        /// The master stands for the source end of a link drawn as a continuation; the link itself
        /// joins the source and the target.
        /// </summary>
        public void AddContinuationMasterLink(IHandle<IContainerElement> oHandleContainer, IHandle<IContinuationMaster> oHandleContMaster, string strSourceKey)
        {
            IContinuationMaster oMaster = pGetObject(oHandleContMaster);
            // The source is resolved immediately, not at parse completion, so a key-based source
            // must already be built. An unknown key or a non-source item sets Source to null.
            oMaster.Source = pResolveItem(pGetObject(oHandleContainer), strSourceKey, true) as ISource;
        }

        public void AddContinuationSlaveLink(IHandle<IContainerElement> oHandleContainer, IHandle<IContinuationSlave> oHandleContSlave, string strTargetKey, IGraphicPath oGraphicPath)
        {
            IContinuationSlave oSlave = pGetObject(oHandleContSlave);
            ITarget oTarget = pResolveItem(pGetObject(oHandleContainer), strTargetKey, false) as ITarget;
            // A target that does not resolve is ignored.
            if (oTarget == null)
            {
                return;
            }

            // A target already on the slave is not added a second time.
            if (!oSlave.Targets.Contains(oTarget))
            {
                oSlave.Targets.Add(oTarget);
            }

            IGraphicTarget oGraphicTarget = oTarget as IGraphicTarget;
            // A null or empty path keeps the target's existing path.
            if (oGraphicTarget != null && oGraphicPath != null && oGraphicPath.Points.Count > 0)
            {
                oGraphicTarget.PathToSource = oGraphicPath;
            }
        }

        public void AddLabel(IHandle<IContainerElement> oHandleContainer, Rectangle oRectBounds, string strText, Font oFont, ContentAlignment eTextAlignment, Color oForeColor, Color oBackColor, Color oBorderColor, DashStyle eBorderStyle)
        {
            GraphicLabel oLabel = new GraphicLabel();
            // The rectangle's X and Y become the label's location, and its Size the label's size.
            oLabel.Location = new GraphicPoint(oRectBounds.X, oRectBounds.Y);
            oLabel.Size = oRectBounds.Size;
            oLabel.Text = strText;
            oLabel.Font = oFont;
            oLabel.TextAlignment = eTextAlignment;
            oLabel.ForeColor = oForeColor;
            oLabel.BackColor = oBackColor;
            oLabel.BorderColor = oBorderColor;
            oLabel.BorderStyle = eBorderStyle;

            IContainerElement oContainer = pGetObject(oHandleContainer);
            // With no container handle, the label goes to the builder-level list returned by
            // GetGraphicObjects.
            if (oContainer != null)
            {
                oContainer.AddGraphicObject(oLabel);
            }
            else
            {
                m_oGraphicObjects.Add(oLabel);
            }
        }

        public void UpdateExplicitCPFieldValue(IHandle<IApplicationItem> oHandleRootDeviceItem, string strFieldKey, string strFieldValue)
        {
            // The item's field tree is searched depth-first for the key; a missing or untyped
            // field is left unchanged.
            IApplicationItem oField = pFindField(pGetObject(oHandleRootDeviceItem), strFieldKey);
            if (oField != null && oField.Type != null)
            {
                oField.Value = oField.Type.CreateValue(strFieldValue);
            }
        }

        public IEnumerable<IDeviceApplication> GetDeviceApplications()
        {
            // Returns the builder's own list, not a copy.
            return m_oDeviceApps;
        }

        public IContinuations GetContinuations()
        {
            return m_oContinuations;
        }

        public IList<IGraphicObject> GetGraphicObjects()
        {
            return m_oGraphicObjects;
        }

        #endregion

        #region Private Methods

        private static T pGetObject<T>(IHandle<T> oHandle) where T : class
        {
            // A null handle, or one not made by this builder, gives null. AddLabel and
            // pGetContinuations treat null as builder level.
            Handle<T> oBox = oHandle as Handle<T>;
            return (oBox != null) ? oBox.BoxedObject : null;
        }

        private static void pSetLocation(object oElement, GraphicPoint oLocation)
        {
            // An object that is not a canvas element keeps no location, and no error is raised.
            ICanvasElement oCanvasElement = oElement as ICanvasElement;
            if (oCanvasElement != null)
            {
                oCanvasElement.Location = oLocation;
            }
        }

        private static void pSetPresentationOrder(object oElement, int nPresentationOrder)
        {
            // Only child canvas elements take a presentation order; others are skipped silently.
            IChildCanvasElement oChildElement = oElement as IChildCanvasElement;
            if (oChildElement != null)
            {
                oChildElement.PresentationOrder = nPresentationOrder;
            }
        }

        private IHandle<IApplicationElement> pAddObject(IContainerElement oContainer, IAppObject oAppObject, int nExecOrderWeight, string strObjectKey, string strUserName, GraphicPoint oCanvasLocation)
        {
            // Setting the key gives the object's items their keys too (key\RIN\name, ...).
            oAppObject.Key = strObjectKey;
            oAppObject.UserName = strUserName;
            oAppObject.ExecOrderWeight = nExecOrderWeight;
            pSetLocation(oAppObject, oCanvasLocation);

            // The cast requires each object passed in to also be an IApplicationElement.
            IApplicationElement oElement = (IApplicationElement)oAppObject;
            oContainer.AddInternalObject(oElement);
            // The object's keyed items are new, so the key cache is dropped.
            m_oDictItems = null;

            return new Handle<IApplicationElement>() { BoxedObject = oElement };
        }

        /// <summary>
        /// Shared by macro inputs, outputs and attributes. It sets position and order, adds the
        /// item to the container and drops the key cache. The container handle must box a
        /// container.
        /// </summary>
        private IHandle<IApplicationItem> pAddInterfacePoint(IHandle<IContainerElement> oHandleContainer, IApplicationItem oItem, GraphicPoint oCanvasLocation, int nPresentationOrder)
        {
            pSetLocation(oItem, oCanvasLocation);
            pSetPresentationOrder(oItem, nPresentationOrder);

            pGetObject(oHandleContainer).AddInterfacePoint(oItem);
            m_oDictItems = null;

            return new Handle<IApplicationItem>() { BoxedObject = oItem };
        }

        /// <summary>
        /// The device of the device application the element belongs to.
        /// </summary>
        private static IDevice pGetDevice(IApplicationElement oElement)
        {
            // For example, an object inside a macro inside a device application walks from the
            // macro to the device application and returns its device. With no device application
            // above, the result is null.
            while (oElement != null && !(oElement is IDeviceApplication))
            {
                oElement = oElement.Container;
            }
            return (oElement != null) ? ((IDeviceApplication)oElement).Device : null;
        }

        private IContinuations pGetContinuations(IContainerElement oContainer)
        {
            return (oContainer != null) ? oContainer.Continuations : m_oContinuations;
        }

        /// <summary>
        /// Finds an item of a list by key, or by name when bByKey is false.
        /// </summary>
        private static IApplicationItem pFindItem(System.Collections.IEnumerable oItems, string strKeyOrName, bool bByKey)
        {
            if (oItems != null)
            {
                // The first match in list order wins; a null list gives null.
                foreach (IApplicationItem oItem in oItems)
                {
                    if ((bByKey ? oItem.Key : oItem.Name) == strKeyOrName)
                    {
                        return oItem;
                    }
                }
            }
            return null;
        }

        private static IApplicationItem pFindField(IApplicationItem oItem, string strFieldKey)
        {
            // The search is depth-first, checking each field before its children, in list order.
            // oItem must not be null.
            if (oItem.Fields != null)
            {
                foreach (IApplicationItem oField in oItem.Fields)
                {
                    if (oField.Key == strFieldKey)
                    {
                        return oField;
                    }
                    IApplicationItem oInnerField = pFindField(oField, strFieldKey);
                    if (oInnerField != null)
                    {
                        return oInnerField;
                    }
                }
            }
            return null;
        }

        private INetworkProfile pGetNetworkProfile()
        {
            // The result is null when no network profile builder is reachable or it has no result.
            // Network-variable and parameter index keys then resolve to null.
            INetworkProfileBuilder oNetworkProfileBuilder = ((IUnknownBuilder)this).QueryInterface<INetworkProfileBuilder>();
            return (oNetworkProfileBuilder != null) ? oNetworkProfileBuilder.GetResult() : null;
        }

        /// <summary>
        /// Resolves a link end: an index-based key ("type|index|subindex") within the container,
        /// any other key among the network items and the items of the device applications.
        /// </summary>
        private IApplicationItem pResolveItem(IContainerElement oContainer, string strKey, bool bSource)
        {
            if (string.IsNullOrEmpty(strKey))
            {
                return null;
            }

            if (strKey.IndexOf(K_INDEX_KEY_SEPARATOR) >= 0)
            {
                return pResolveIndexKey(oContainer, strKey, bSource);
            }

            IApplicationItem oItem;
            // TryGetValue leaves null for an unknown key.
            pGetItemsByKey().TryGetValue(strKey, out oItem);
            return oItem;
        }

        private IApplicationItem pResolveIndexKey(IContainerElement oContainer, string strKey, bool bSource)
        {
            string[] astrParts = strKey.Split(K_INDEX_KEY_SEPARATOR);
            int nIndex, nSubIndex;
            // Exactly three parts and a numeric index are required. For example, "2|5" has two
            // parts and resolves to null.
            if (astrParts.Length != 3 || !int.TryParse(astrParts[1], out nIndex))
            {
                return null;
            }
            if (!int.TryParse(astrParts[2], out nSubIndex))
            {
                // A non-numeric subindex falls back to 0, so "2|5|x" counts as "2|5|0".
                nSubIndex = 0;
            }

            if (astrParts[0] == K_NV_ID || astrParts[0] == K_CP_ID)
            {
                INetworkProfile oNetworkProfile = pGetNetworkProfile();
                if (oNetworkProfile == null)
                {
                    return null;
                }
                // Network variables index the profile's volatile items and configuration
                // parameters its permanent items, and the subindex is not used. For example,
                // "3|4|0" is the fifth permanent item.
                return pGetAt((astrParts[0] == K_NV_ID) ? pToList(oNetworkProfile.VolatilesItems) : pToList(oNetworkProfile.PermanentItems), nIndex);
            }

            // The other types count elements: the container's AppElements, or the device
            // applications when there is no container.
            List<IApplicationElement> oElements = new List<IApplicationElement>();
            if (oContainer != null)
            {
                oElements.AddRange(oContainer.AppElements);
            }
            else
            {
                foreach (IDeviceApplication oDeviceApp in m_oDeviceApps)
                {
                    oElements.Add((IApplicationElement)oDeviceApp);
                }
            }

            IApplicationElement oElement = pGetAt(oElements, nIndex);
            if (oElement == null)
            {
                return null;
            }

            IEnumerable<IApplicationItem> oItems;
            switch (astrParts[0])
            {
                case K_OBJ_INP_ID:
                    oItems = oElement.Inputs;
                    break;
                case K_OBJ_OUT_ID:
                    oItems = oElement.Outputs;
                    break;
                // Untyped keys come from links inside a macro. For example, "|2|1" takes the
                // second output of the third element when resolving a source, and its second input
                // when resolving a target.
                case "":
                    oItems = bSource ? oElement.Outputs : oElement.Inputs;
                    break;
                default:
                    // Any other type ID gives null, so the link is dropped.
                    return null;
            }
            return (oItems != null) ? pGetAt(pToList(oItems), nSubIndex) : null;
        }

        private static List<T> pToList<T>(IEnumerable<T> oItems)
        {
            // The items are copied to a list so that positions can be taken by index.
            return new List<T>(oItems);
        }

        private static T pGetAt<T>(IList<T> oList, int nIndex) where T : class
        {
            // Out-of-range indices, negative ones included, give null rather than throwing.
            return (nIndex >= 0 && nIndex < oList.Count) ? oList[nIndex] : null;
        }

        /// <summary>
        /// Every keyed item the links can name: the network items and, through the device
        /// applications, their profiles and the objects they hold. Built again after any element or
        /// item is added.
        /// </summary>
        private Dictionary<string, IApplicationItem> pGetItemsByKey()
        {
            if (m_oDictItems == null)
            {
                m_oDictItems = new Dictionary<string, IApplicationItem>();

                INetworkProfile oNetworkProfile = pGetNetworkProfile();
                if (oNetworkProfile != null)
                {
                    // Network items are registered first. A device-side item with the same key
                    // overwrites the entry later, since the indexer keeps the last one.
                    foreach (INetworkItem oItem in oNetworkProfile.NetworkItems)
                    {
                        pRegisterItem(oItem);
                    }
                }
                foreach (IDeviceApplication oDeviceApp in m_oDeviceApps)
                {
                    pRegisterElementItems((IApplicationElement)oDeviceApp);
                }
            }
            return m_oDictItems;
        }

        private void pRegisterElementItems(IApplicationElement oElement)
        {
            pRegisterItems(oElement.Inputs);
            pRegisterItems(oElement.Outputs);
            pRegisterItems(oElement.Attributes);

            // Containers such as macros recurse into their inner elements, so items at any depth
            // are registered.
            IContainerElement oContainer = oElement as IContainerElement;
            if (oContainer != null)
            {
                foreach (IApplicationElement oInnerElement in oContainer.AppElements)
                {
                    pRegisterElementItems(oInnerElement);
                }
            }
        }

        private void pRegisterItems(IEnumerable<IApplicationItem> oItems)
        {
            if (oItems != null)
            {
                foreach (IApplicationItem oItem in oItems)
                {
                    pRegisterItem(oItem);
                }
            }
        }

        private void pRegisterItem(IApplicationItem oItem)
        {
            // Items without a key are not registered themselves, but their fields still are.
            if (!string.IsNullOrEmpty(oItem.Key))
            {
                m_oDictItems[oItem.Key] = oItem;
            }
            if (oItem.Fields != null)
            {
                foreach (IApplicationItem oField in oItem.Fields)
                {
                    pRegisterItem(oField);
                }
            }
        }

        #endregion

        #region nested types

        /// <summary>
        /// pGetObject can unwrap only this class's handles, so handles must come from this builder.
        /// </summary>
        private class Handle<T> : IHandle<T> where T : class
        {
            public T BoxedObject { get; set; }
        }

        #endregion
    }
}
