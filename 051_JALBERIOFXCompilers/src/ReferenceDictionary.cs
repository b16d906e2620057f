/*
 * Builds, once per application, a lookup from item, parameter and contact keys to hex-encoded
 * reference strings, which the compiler then reads through two query methods. The constructor
 * fills it in a fixed order. Device item positions come first, because the network and
 * device-application passes read them; then come network items, device interconnections and object
 * outputs, then service and address-book parameters, and last the trend parameters. Most entries
 * go into one shared map whose Add throws on a repeated key, so each key may be registered by only
 * one pass. In Distributed format, network leaves and top-level items also get a second reference
 * in a separate map, which application lookups prefer.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using JALBERIO.Common.Application;
using JALBERIO.Common.Types;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Services;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Trends;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FX.Common;

using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers
{
	/// <summary>
	/// Filled entirely by the constructor and read afterwards through GetDeviceLevelReference and
	/// GetApplicationReference. Several passes also write the assigned index or reference back onto
	/// the model objects.
	/// </summary>
	public class ReferenceDictionary : ICompilingDictionary
	{
        private const string XML_APPLICATION_POINTS = "ApplicationPoints";
        private const string XML_DEVICE_POINTS = "DevicePoints";
        private const string XML_SERVICES_REFERENCES = "ServiceReferences";
        private const string XML_TRENDS_REFERENCES = "TrendsReferences";
        /// <summary>
        /// Holds every reference produced by the loaders, keyed by item key, GlobalKey, contact key
        /// or a built TE/TR trend key.
        /// </summary>
        Dictionary<String, String> m_innerDictionary;

        /// <summary>
        /// Filled only in Distributed format, with the distributed references of leaf and top-level
        /// network items; GetApplicationReference checks it first.
        /// </summary>
        Dictionary<String, String> m_innerDistributedDictionary;

        /// <summary>
        /// Maps a device item key to its number within its device application; that number is the
        /// object number when device items are encoded.
        /// </summary>
        Dictionary<String, short> m_deviceItemIndexes;

        /// <summary>
        /// Number of array-typed network items seen so far; the current item's fields use it as
        /// their array number.
        /// </summary>
        short   m_arrayIndex        = 0;        
        /// <summary>
        /// Number of non-array struct-typed network items seen so far; the current item's fields
        /// use it as their struct number.
        /// </summary>
        short   m_structIndex       = 0;

        eCDBApplicationFormat   m_eCDBApplicationFormat;

        /// <summary>
        /// Constructor 
        /// </summary>
        /// <param name="application"></param>
        public ReferenceDictionary(IApplication application, Boolean bIsSlave)
        {
            m_innerDictionary = new Dictionary<String, String>();
            m_innerDistributedDictionary = new Dictionary<String, string>();
            m_deviceItemIndexes = new Dictionary<string, short>();
            // The format is read once and decides which passes add distributed entries and how
            // contacts are numbered.
            m_eCDBApplicationFormat = application.CDBFormat;

            // Must run before the network and device-application passes, which look device items
            // up by key and throw if a key is missing.
            loadDeviceItemIndexes(application);
            loadNetworkProfile(application.NetworkProfile, m_eCDBApplicationFormat);
            loadDeviceApplication(application);
            loadServiceParameters(application);
            loadTrends(application);
        }

        private void loadTrends(IApplication application)
        {
            // Only the first device application supplies trends, so at least one must exist.
            IDeviceApplication oDeviceApp = application.DeviceApplications[0];
            IDevice oDevice = oDeviceApp.Device;

            ITrendContainer oReadOnlyTrends = oDeviceApp.TrendContainer;
            ITrendsConfig TrendConfig = oDevice.TrendsConfiguration;

            if (oReadOnlyTrends != null && oReadOnlyTrends.TrendEvent != null)
            {
                ILogicEvent oTrendEvent = oReadOnlyTrends.TrendEvent;

                string sKey;

                int nTrendIndex = 1;

                // Set the start index at 0
                short startIndex = 0;

                //Add Trend Event references with "TE" key
                foreach (ITrendEventState state in oTrendEvent.States)
                {
                    foreach (IParameter parameter in state.EventParameters)
                    {
                        // The key is "TE" plus the state's position, then the part of the
                        // parameter key from its first backslash; a key without a backslash gets
                        // one prepended. For example, key "Unit\Limit" in the second state gives
                        // "TE2\Limit", and so does "Limit".
                        sKey = "TE" + nTrendIndex;
                        string str = parameter.Key;
                        int startIndx = str.IndexOf("\\");
                        sKey += startIndx > 0 ? str.Substring(startIndx) : "\\" + str;

                        // The index counts every parameter, shown or not, so each index stays tied
                        // to its position across all states. With two states of three parameters
                        // each, the indexes run from 0 to 5.
                        if (parameter.DisplayChangeable)
                        {
                            pAddSinlgeTrendParameterReference(sKey, startIndex++, parameter);  
                        }
                        else
                        {
                            startIndex++;
                        }               
                    }

                    // Next Trend Item
                    nTrendIndex++;
                }

                // No add Trend Readonly Parameters with " TR" key
                // Start with index 3 because up until now we have an event with two states: TE1, TE2

                nTrendIndex = 1;
                startIndex = 3;

                // Every parameter of one trend shares that trend's index, which advances once per
                // trend: the first trend uses 3 and the second uses 4.
                foreach (ITrend oTrend in oReadOnlyTrends.Trends)
                {
                    // Each trend walks the same device-level parameter list, so its keys differ
                    // from the other trends' keys only in the TRn prefix.
                    foreach (IParameter parameter in TrendConfig.Parameters)
                    {
                        sKey = "TR" + nTrendIndex;
                        string str = parameter.Key;
                        int startIndx = str.IndexOf("\\");
                        sKey += startIndx > 0 ? str.Substring(startIndx) : "\\" + str;

                        if (parameter.DisplayChangeable)
                        {
                            pAddSinlgeTrendParameterReference(sKey, startIndex, parameter);
                        }
                    }

                    // Finished one function block. Incremet the index
                    startIndex++;

                    // Next Trend Item
                    nTrendIndex++;
                }
            }
        }

        private void loadServiceParameters(IApplication application)
        {
            // One running index is shared by every service, the modem and, in Distributed format,
            // the contacts. The numbers therefore depend on the order of application.Services.
            short   index	= 0;

            foreach (IService oService in application.Services)
            {
                switch(oService.Type)
                {
                    case eServiceType.Email:
                        pAddMailAreaReferences(oService as IMailService, application.AddressBook, ref index);
                        break;
                    case eServiceType.Fax:
                        pAddFaxAreaReferences(oService as IFaxService, application.AddressBook, ref index);
                        break;
                    case eServiceType.Printer:
                        pAddPrinterAreaReferences(oService as IPrinterService, ref index);
                        break;
                    case eServiceType.Sms:
                        pAddSmsAreaReferences(oService as ISMSService, application.AddressBook, ref index);
                        break;
                    case eServiceType.Web:
                        // The web area also registers the email service's ISP access fields, so a
                        // web service needs an email service in the application.
                        pAddWebAreaReferences(oService as IWebService, application.Services[eServiceType.Email] as IMailService,ref index);
                        break;
                }
            }

            foreach(IHWResource oResource in application.Resources)
            {
                switch(oResource.Type)
                {
                    case eResourceType.Modem:
                        pAddModemAreaReferences(oResource as IModemResource, ref index);
                        break;
                }
            }

            // In Distributed format each contact is numbered once, after every service and
            // resource, instead of once per service as in Standalone format.
            if(m_eCDBApplicationFormat == eCDBApplicationFormat.Distributed)
            {
                if (application.AddressBook != null)
                {
                    foreach (IGroup group in application.AddressBook.Groups)
                    {
                        foreach (IContact contact in group.Contacts)
                        {
                            // Add throws if two contacts share a key.
                            contact.ExportIndex = index++;
                            String  sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildDisplayReference(contact.ExportIndex,eDisplayRefType.ServiceParameter));
                            m_innerDictionary.Add(contact.Key, sEncoded);
                        }
                    }
                }
            }
        }

        private void pAddModemAreaReferences(IModemResource iModemResource, ref short index)
        {
            // The modem contributes only its card PIN, which takes one index.
            pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iModemResource.CardPin);
        }

        /// <summary>
        /// Registers the IP address, then both fields of each authentication couple, then for each
        /// ISP access entry the two fields of its second field. For example, starting at 10 with
        /// one couple and one ISP entry: the IP gets 10, the couple 11 and 12, and the ISP fields
        /// 13 and 14.
        /// </summary>
        private void pAddWebAreaReferences(IWebService iWebService, IMailService oMailService, ref short index)
        {
            pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iWebService.IPAddress);

            foreach (IParameter iParam in iWebService.AutenticationCouples.NestedParameters)
            {
                pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, (IParameter)iParam.Fields[0]);
                pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, (IParameter)iParam.Fields[1]);
            }

            foreach (IParameter iParam in oMailService.ISPAccesParameter.NestedParameters)
            {
                IParameter iSubParam = iParam.Fields[1] as IParameter;
                pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, (IParameter)iSubParam.Fields[0]);
                pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, (IParameter)iSubParam.Fields[1]);
            }
        }

        private void pAddSmsAreaReferences(ISMSService iSMSService, IAddressBook oAddrBook, ref short index)
        {

            pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iSMSService.Location);
            // Distributed format leaves one index unassigned after the location, so a location at
            // 5 makes the first contact number 6 unused and starts the address book at 7.
            if(m_eCDBApplicationFormat == eCDBApplicationFormat.Distributed)
            {
                index++;
            }

            pAddAddressBookReferences(iSMSService,oAddrBook, ref index);
			
			// The service center is registered only in Distributed format, after every contact
			// property.
			if(m_eCDBApplicationFormat == eCDBApplicationFormat.Distributed)
            {
				pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iSMSService.ServiceCenter);
			}
        }

        /// <summary>
        /// Printer services register nothing and leave the index unchanged.
        /// </summary>
        private void pAddPrinterAreaReferences(IPrinterService iPrinterService, ref short index)
        {
        }

        private void pAddFaxAreaReferences(IFaxService iFaxService, IAddressBook addressBook, ref short index)
        {

            // Location
            pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iFaxService.Location);

            pAddAddressBookReferences(iFaxService,addressBook, ref index);
        }

        private void pAddMailAreaReferences(IMailService iMailService, IAddressBook addressBook, ref short index)
        {
            // The location comes first, then all ISP user names (first field), then all passwords
            // (third field). With two entries starting at 0: location 0, user names 1 and 2,
            // passwords 3 and 4.
            pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iMailService.Location);

            // ISP Username
            foreach(IParameter oParam in iMailService.ISPAccesParameter.NestedParameters)
            {
                IParameter iUserName = oParam.Fields[0] as IParameter;
                pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iUserName);
            }

            // ISP Password
            foreach (IParameter oParam in iMailService.ISPAccesParameter.NestedParameters)
            {
                IParameter iPassword = oParam.Fields[2] as IParameter;
                pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iPassword);
            }

            pAddAddressBookReferences(iMailService,addressBook, ref index);
            // The delivery failure address follows every contact property, so its number grows
            // with the size of the address book.
            pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, iMailService.DeliveryFailureAddress);
        }

        /// <summary>
        /// Adds the contact address references with addressing:
        /// 1. Address book key
        /// 2. Address with service type suffix (ADDRESS_XXX
        /// </summary>
        /// <param name="oService">The service to which the addresses should be exported</param>
        /// <param name="addressBook">The address book to export</param>
        /// <param name="index">Global index</param>
        public void pAddAddressBookReferences(IService oService, IAddressBook addressBook, ref short index)
        {
            // A null address book registers nothing and leaves index unchanged.
            if (addressBook != null)
            {
                foreach (IGroup group in addressBook.Groups)
                {
                    foreach (IContact contact in group.Contacts)
                    {
                        if (m_eCDBApplicationFormat == eCDBApplicationFormat.Standalone)
                        {
                            // In STANDARD format each contact is re-numbered for every service
                            // that exports the address book; its key keeps the latest number.
                            contact.ExportIndex = index++;

                            String sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildDisplayReference(contact.ExportIndex, eDisplayRefType.ServiceParameter));
                            m_innerDictionary[contact.Key] = sEncoded;
                        }

                        // Only contacts with a property for this service's type get a property
                        // entry. In Standalone format, starting at 4 with contact A having the
                        // property and B not: A takes 4, A's property 5, and B 6.
                        IContactProperty oProperty = contact.GetProperty(oService.Type);
                        if (oProperty != null)
                        {
                            pAddSinlgeParameterReference(ref index, eDisplayRefType.ServiceParameter, oProperty);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Walks display-changeable parameters depth-first. Each parameter takes the next index
        /// before its Fields and then its NestedParameters; a parameter that is not changeable is
        /// skipped together with all its children.
        /// </summary>
        private void pAddParametersReference(ref short index, eDisplayRefType refType, System.Collections.IEnumerable iParameters)
        {
            foreach (IParameter Param in iParameters)
            {
                if (Param.DisplayChangeable)
                {
                    pAddSinlgeParameterReference(ref index, refType, Param);
                    if ((Param.Fields != null) && (Param.Fields.Count > 0))
                    {
                        pAddParametersReference(ref index, refType, Param.Fields);
                    }

                    if ((Param.NestedParameters != null) && (Param.NestedParameters.Count > 0))
                    {
                        pAddParametersReference(ref index, refType, Param.NestedParameters);
                    }
                }
            }
        }

        private void pAddSinlgeParameterReference(ref short index, eDisplayRefType refType, IParameter oParameter)
        {
            // The post-increment leaves index on the next free number, and the assigned number
            // stays on the parameter as its ExportIndex. Add throws if the GlobalKey is already
            // registered.
            oParameter.ExportIndex = index++;
            String sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildDisplayReference(oParameter.ExportIndex, refType));
            m_innerDictionary.Add(oParameter.GlobalKey, sEncoded);
        }

        private void pAddSinlgeParameterReference(ref short index, eDisplayRefType refType, IContactProperty oProperty)
        {
            // Numbers a contact property the same way: it keeps the number as its ExportIndex and
            // is keyed by its GlobalKey, which must not be registered yet.
            oProperty.ExportIndex = index++;
            String sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildDisplayReference(oProperty.ExportIndex, refType));
            m_innerDictionary.Add(oProperty.GlobalKey, sEncoded);
        }

        private void pAddSinlgeTrendParameterReference(String sKey, short index, IParameter oParameter)
        {
            // Unlike the other helpers, this one takes the index by value and writes nothing back,
            // so the caller decides when the index advances.
            eDisplayRefType refType = eDisplayRefType.TrendParameter;
            String sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildDisplayReference(index, refType));
            m_innerDictionary.Add(sKey, sEncoded);
        }

        /// <summary>
        /// After construction, equals the number of non-array struct-typed network items in the
        /// profile.
        /// </summary>
        public short StructCounter
        {
            get { return m_structIndex; }
        }

        /// <summary>
        /// After construction, equals the number of array-typed network items in the profile.
        /// </summary>
        public short ArrayCounter{
            get{return m_arrayIndex;}
        }

        /// <summary>
        /// Implementation of ICompilingDictionary Interface
        /// Gets the device level reference.
        /// </summary>
        /// <param name="Key">The id key.</param>
        /// <returns></returns>
        public String GetDeviceLevelReference(String Key)
        {
            // TryGetValue sets the out value to null on a miss, so an unknown key returns null
            // rather than the empty string. Only the shared map is searched.
            String  retVal  ="";
            m_innerDictionary.TryGetValue(Key, out retVal);
            return retVal;
        }
        /// <summary>
        /// Implementation of ICompilingDictionary Interface
        /// Gets the application reference.
        /// </summary>
        /// <param name="Key">The key.</param>
        /// <returns></returns>
        public String GetApplicationReference(String Key)
        {
            String retVal = null;
            // In Distributed format, a network item's distributed reference takes precedence over
            // its entry in the shared map.
            if (m_eCDBApplicationFormat == eCDBApplicationFormat.Distributed)
            {
                m_innerDistributedDictionary.TryGetValue(Key, out retVal);
            }

            if (retVal == null)
            {
                m_innerDictionary.TryGetValue(Key, out retVal);
                if(retVal == null)
                {
                    // Unknown keys get this fixed fallback instead of null.
                    retVal = "0000";
                }
            }

            return retVal;

        }

        private void loadDeviceItemIndexes(IApplication application)
        {
            IContainerElement devApp;

            // for every dev app
            // the references are calculated
            foreach (IDeviceApplication item in application.DeviceApplications)
            {
                devApp = item as IContainerElement;
                this.loadSingleDeviceApplicatioinItemIndexes(devApp);
            }
        }

        private void loadSingleDeviceApplicatioinItemIndexes(IContainerElement devApp)
        {

            List<IDeviceItem> lInputItem = new List<IDeviceItem>();
            List<IDeviceItem> lOutputItem = new List<IDeviceItem>();
            List<IDeviceItem> lTimerCP = new List<IDeviceItem>();
            List<IDeviceItem> lCounterCP = new List<IDeviceItem>();


            // Timer and counter CPs are split from the other inputs because each kind is numbered
            // from 0 on its own; outputs are taken without any split.
            foreach (IDeviceItem item in  devApp.Inputs)
            {
                if (item.ItemCategory == eItemCategory.TIMERCP)
                {
                    lTimerCP.Add(item);
                }
                else if (item.ItemCategory == eItemCategory.COUNTERCP)
                {
                    lCounterCP.Add(item);
                }
                else
                {
                    lInputItem.Add(item);
                }

            }

            // Sorting by PositionIndex makes the numbers follow item position rather than
            // collection order. List.Sort is not stable, so items with equal positions may come
            // out in either order.
            lInputItem.Sort(new ItemComparer());
            lCounterCP.Sort(new ItemComparer());
            lTimerCP.Sort(new ItemComparer());

            foreach (IDeviceItem item in  devApp.Outputs)
            {
                lOutputItem.Add(item);
            }
            lOutputItem.Sort(new ItemComparer());

            // Inputs and then outputs share one sequence: three inputs and two outputs get 0 to 2
            // and 3 to 4. Timer CPs and counter CPs each start again at 0.
            short indexCounter  =0;

            // Add references for inputs
            foreach (IDeviceItem item in lInputItem)
            {
                m_deviceItemIndexes.Add(item.Key, indexCounter++);
            }

            // Add references for outputs
            foreach (IDeviceItem item in lOutputItem)
            {
                m_deviceItemIndexes.Add(item.Key, indexCounter++);
            }

            // Add references for timer CPs
            indexCounter = 0;
            foreach (IDeviceItem item in lTimerCP)
            {
                m_deviceItemIndexes.Add(item.Key, indexCounter++);
            }

            // Add references for counter CPs
            indexCounter = 0;
            foreach (IDeviceItem item in lCounterCP)
            {
                m_deviceItemIndexes.Add(item.Key, indexCounter++);
            }
        }

        private void loadNetworkProfile(INetworkProfile netProfile, eCDBApplicationFormat format)
        {
            foreach (INetworkItem item in netProfile.NetworkItems)
            {
                // A fresh field counter per network item makes the leaf fields of each item start
                // at 0.
                short fieldCounter  = 0;
                // The counters are passed by value before they are incremented, so an item sees
                // the count of struct or array items before it. For items int, struct, array,
                // struct, the structs get 0 and 1 and the array gets 0; non-struct items take no
                // number.
                pAddNetworkItem(item, format, m_structIndex, m_arrayIndex, ref fieldCounter);

                IStructType pStructItemType = item.Type as IStructType;
                if (pStructItemType != null)
                {
                    if (pStructItemType.IsArray)
                    {
                        m_arrayIndex++;
                    }
                    else
                    {
                        m_structIndex++;
                    }
                }
            }      
        }

        private void pAddNetworkItem(INetworkItem netItem, eCDBApplicationFormat format, 
            short structIndex, short arrayIndex, ref short fieldCounter)
        {
            // Permanent items encode as CP supply and all others as NVI supply. The same kind is
            // used for the device items they connect to.
            eRefType    refType     = eRefType.NVISupply;
            if (netItem.IsPermanent)
            {
                refType = eRefType.CPSupply;
            }

            // Items with ExportIndex -1 are skipped together with all their fields.
            if(netItem.ExportIndex!=-1)
            { 
                // The first reference is built from ExportIndex and Offset, and it is stored both
                // on the item and in the shared map.
                String  sEncoded    = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(refType, netItem.ExportIndex, netItem.Offset));
                (netItem as ICompilableItem).Reference = sEncoded;
                m_innerDictionary.Add(netItem.Key, sEncoded);

                if (netItem.Fields != null && netItem.Fields.Count > 0)
                {
                    // Fields are visited before this item's distributed handling and share
                    // fieldCounter by reference, so leaf fields are numbered depth-first across
                    // the whole tree.
                    foreach (INetworkItem subitem in netItem.Fields)
                    {
                        pAddNetworkItem(subitem, format, structIndex,arrayIndex,ref fieldCounter);
                    }
                }


                if (format == eCDBApplicationFormat.Distributed)
                {
                    // An output registers every connected target device item, and an input
                    // registers its source device item if it has one. Each device item key can be
                    // added only once, so a device item reached through two network items makes
                    // Add throw.
                    if (netItem.Direction == eDirection.Output)
                    {
                        ISource source = netItem as ISource;

                        if (source.Targets != null)
                        {
                            foreach (ITarget item in source.Targets)
                            {
                                IDeviceItem devItem = item as IDeviceItem;
                                short devIndex = m_deviceItemIndexes[devItem.Key];
                                sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(refType, devIndex, devItem.Offset));
                                m_innerDictionary.Add(devItem.Key, sEncoded);
                            }
                        }
                    }
                    else
                    {
                        ITarget target = netItem as ITarget;
                        IDeviceItem devItem = target.Source as IDeviceItem;

                        if (devItem != null)
                        {
                            short devIndex = m_deviceItemIndexes[devItem.Key];                            
                            sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(refType, devIndex, devItem.Offset));
                            m_innerDictionary.Add(devItem.Key, sEncoded);
                        }
                    }


                    // Only leaves and top-level items get a distributed reference; intermediate
                    // structure nodes keep just their first one.
                    if(netItem.IsLeaf || netItem.Parent == null)
                    {
                        refType     = eRefType.DistribNVSupply;;
                        if (netItem.IsPermanent)
                        {
                            refType = eRefType.DistribCPSupply;
                        }

                        // Top-level items, and leaves that are not fields, keep their export index
                        // and offset.
                        short   objectNumber= netItem.ExportIndex;
                        short   fieldIndex  = netItem.Offset;

                        // A leaf field is addressed through its root: the object number is the
                        // root's array or struct number, and the field index is the field's
                        // position among the root's leaf fields. For example, two leaf fields of
                        // struct number 2 get object 2 with fields 0 and 1. The root's type must
                        // be a struct type.
                        if(netItem.IsFieldItem && netItem.IsLeaf)
                        {
                            fieldIndex  = fieldCounter++;

                            if(((netItem.RetrieveRoot().Type as IStructType).IsArray))
                            {
                                refType     = eRefType.DistribArraySupply;
                                objectNumber= arrayIndex;
                            }
                            else
                            {
                                refType     = eRefType.DistribStructSupply;
                                objectNumber= structIndex;
                            }
                        }

                        // This replaces the first reference set on the item, so in Distributed
                        // format the item carries its distributed reference while the shared map
                        // keeps the first one.
                        sEncoded    = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(refType, objectNumber, fieldIndex));
                        (netItem as ICompilableItem).Reference = sEncoded;
                        m_innerDistributedDictionary.Add(netItem.Key, sEncoded);
                    }
                }
            }
        }

        private void loadDeviceApplication(IApplication app)
        {
            // For each device application the passes run in order: interconnections, explicit
            // counter CPs, then object outputs, all adding to the shared map.
            foreach (IDeviceApplication item in app.DeviceApplications)
            {
                IContainerElement devApp = item as IContainerElement;
                pAddDeviceInterconnectionItem(devApp);
                pAddExplicitCPs(item.Profile.PermanentItems);
                foreach (IAppObject iAppObject in item.AppObjects)
                {
                    if (iAppObject is IMacroObject)
                    {
                        pScanMacro(iAppObject as IMacroObject);
                    }
                    else
                    {
                        pScanNativeObject(iAppObject);                        
                    }
                }
            }
        }

        private void pAddExplicitCPs(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceItem> oDevCPs)
        {
            // Among the profile's permanent items, only counter CPs get a reference here, using
            // their number among counter CPs; timer CPs get none.
            foreach (IDeviceItem item in oDevCPs)
            {
                if (item.ItemCategory == eItemCategory.COUNTERCP)
                {
                    short devIndex  = m_deviceItemIndexes[item.Key];
                    string sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(eRefType.CPSupply, devIndex, item.Offset));
                    m_innerDictionary.Add(item.Key, sEncoded);
                }
            }
        }

        private void pAddDeviceInterconnectionItem(IContainerElement oContainer)
        {
            // An output is registered only when its first target is a device item. In that case
            // the output itself, which must also be a device item for the cast, and only that
            // first target get NVI supply references.
            foreach (IApplicationItem item in oContainer.Outputs)
            {
                ISource source = (ISource)item;

                if (source.Targets != null && source.Targets.Count > 0)
                {
                    if (source.Targets[0] is IDeviceItem)
                    {
                        IDeviceItem devItem = (IDeviceItem)source;
                        short devIndex = m_deviceItemIndexes[devItem.Key];
                        string sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(eRefType.NVISupply, devIndex, devItem.Offset));
                        m_innerDictionary.Add(devItem.Key, sEncoded);

                        devItem = (IDeviceItem)source.Targets[0];
                        devIndex = m_deviceItemIndexes[devItem.Key];
                        sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(eRefType.NVISupply, devIndex, devItem.Offset));
                        m_innerDictionary.Add(devItem.Key, sEncoded);
                    }
                }
            }
        }

        private void pScanNativeObject(IAppObject obj)
        {
            // Only UI-visible outputs are registered, each addressed by its object's execution
            // order and its own index.
            foreach (IOutput oOutput in obj.Outputs)
            {
                if (oOutput.IsUIVisible)
                {
                    String sEncoded = BaseConverter.ByteToHex(ReferenceGenerator.BuildItemReference(eRefType.OutputSupply, obj.ExecOrder, (short)oOutput.Index));
                    (oOutput as ICompilableItem).Reference = sEncoded;
                    m_innerDictionary.Add(oOutput.Key, sEncoded);
                }
            }
        }

        private void pScanMacro(IMacroObject iMacroObject)
        {
            // Recurses through nested macros so that native objects at any depth are scanned;
            // macro objects themselves add no entries.
            foreach (IAppObject obj in iMacroObject.AppObjects)
            {
                if (obj is IMacroObject)
                {
                    pScanMacro(obj as IMacroObject);
                }
                else
                {
                    pScanNativeObject(obj);                    
                }
            }
        }

        /// <summary>
        /// Orders device items by ascending PositionIndex; the device item numbering depends on
        /// this order.
        /// </summary>
        class ItemComparer : IComparer<IDeviceItem>
        {

            public int Compare(IDeviceItem x, IDeviceItem y)
            {
                return x.PositionIndex.CompareTo(y.PositionIndex);
            }
        }
	}
}
