/*
 * Computes memory-size and usage statistics for one container element: how many application
 * objects, network points, struct and array points, events, trends and room sensors it has, the
 * four firmware-dimension totals (CDB, DDB, SDB, ShDB), and how often each I/O channel and channel
 * setup is used. Calculate resets all state through pClearStatistics and then gathers top-level
 * figures, taking one branch for a device application and another for an application. It then
 * walks AppElements: leaf elements go through Increment(IApplicationElement), and nested
 * containers are recalculated and merged through Increment(IContainerElement). Repeated channels,
 * setups and object ids are merged into dictionaries, whose entries are replaced by new info
 * objects that carry the summed NumOfInstances. The list properties wrap the current dictionary
 * values, so they reflect the last Calculate plus any later Increment calls.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Common
{
    /// <summary>
    /// Serves both the application-level and the container-level statistics interfaces from one set
    /// of counters. The numbers only become meaningful after Calculate, or after Increment calls on
    /// a freshly constructed instance.
    /// </summary>
    public class ContainerElementStatistics : IApplicationStatistics, IContainerElementStatistics
    {
        /// <summary>
        /// The element whose statistics are computed; it is set once in the constructor and read by
        /// Calculate.
        /// </summary>
        private IContainerElement m_oContainerElement;
        /// <summary>
        /// Keyed by the upper-cased SwId, so ids that differ only in letter case merge into one
        /// entry whose NumOfInstances is summed.
        /// </summary>
        private Dictionary<string, IAppObjectInfo> m_oDictAppObjectInfos;
        /// <summary>
        /// Keyed by SetupID, which HwObjectSetupInfo takes from the setup enum's ToNumeric value.
        /// Only AI and AO setups are kept, in these two dictionaries.
        /// </summary>
        private Dictionary<int, IHwObjectSetupInfo> m_oDictAIChannelSetups;
        private Dictionary<int, IHwObjectSetupInfo> m_oDictAOChannelSetups;
        /// <summary>
        /// The four used-channel dictionaries are keyed by channel number only, so each channel
        /// type needs its own dictionary to keep, for example, AI 3 apart from DO 3.
        /// </summary>
        private Dictionary<int, IChannelInfo> m_oDictUsedAIChannels;
        private Dictionary<int, IChannelInfo> m_oDictUsedAOChannels;
        private Dictionary<int, IChannelInfo> m_oDictUsedDIChannels;
        private Dictionary<int, IChannelInfo> m_oDictUsedDOChannels;
        /// <summary>
        /// Counts every non-virtual element, plus the NumberOfObjects of each merged child
        /// container.
        /// </summary>
        private int m_nNumAppObjects;
        private int m_nNumNV;
        private int m_nNumCP;
        private int m_nNumStruct;
        private int m_nNumArray;
        private int m_nNumEvents;
        private int m_nNumTrends;
        private int m_nNumRoomSensors;
        /// <summary>
        /// Filled only for an IApplication, with each network item type's NumericID as a string; it
        /// is not merged from child containers.
        /// </summary>
        private ITypeInfoList m_UsedSNVTs;
        /// <summary>
        /// Running totals of the four memory areas, built from the application extras, each object
        /// and each child container.
        /// </summary>
        private FwDimension m_FwDimension;

        public ContainerElementStatistics(IContainerElement oContainerElement)
        {
            m_oContainerElement = oContainerElement;
            // Starting from cleared state means the properties return empty lists and zero counts
            // before Calculate has ever run.
            pClearStatistics();
        }

        /// <summary>
        /// Replaces every collection and the FwDimension with new instances instead of emptying
        /// them, so each Calculate starts from zero. A FwDimension reference taken earlier keeps
        /// its old values.
        /// </summary>
        private void pClearStatistics()
        {
            m_oDictAppObjectInfos = new Dictionary<string, IAppObjectInfo>();
            m_oDictAIChannelSetups = new Dictionary<int, IHwObjectSetupInfo>();
            m_oDictAOChannelSetups = new Dictionary<int, IHwObjectSetupInfo>();
            m_oDictUsedAIChannels = new Dictionary<int, IChannelInfo>();
            m_oDictUsedAOChannels = new Dictionary<int, IChannelInfo>();
            m_oDictUsedDIChannels = new Dictionary<int, IChannelInfo>();
            m_oDictUsedDOChannels = new Dictionary<int, IChannelInfo>();
            m_UsedSNVTs = new TypeInfoList();

            m_nNumAppObjects = 0;
            m_nNumArray = 0;
            m_nNumCP = 0;
            m_nNumEvents = 0;
            m_nNumNV = 0;
            m_nNumStruct = 0;
            m_nNumTrends = 0;
            m_nNumRoomSensors = 0;
            m_FwDimension = new FwDimension();
        }

        /// <summary>
        /// Adds only CDB bytes that no application object accounts for. The fixed parts are 38 + 10
        /// + 7 = 55. On top of that come 7 per internally connected volatile item, 5 plus the Type
        /// length per internally connected permanent item, and 4 per N2 point when the N2Open flag
        /// is set. Example: 2 internal volatiles, 1 internal permanent of Type length 3 and 4 N2
        /// points give 55 + 14 + 8 + 16 = 93.
        /// </summary>
        private void pCompleteFwDimension(IApplication oApp)
        {
            // this stuff is not related with standard application objects,
            // so it has to be calculated according to users network connections
            // + CDB for MGR object
            m_FwDimension.CDB += 38;

            // for each network connection, either volatile or permanent (which is internally connected)
            // a 7 byte entry has to be added, because of point segment and SNVs FID & NVindex
            // of FB object
            foreach (IConnectionItem i__Node in oApp.NetworkProfile.VolatilesItems)
            {
                // Items without an internal connection add nothing here.
                if (i__Node.InternalConnected == true)
                {
                    m_FwDimension.CDB += 7;
                }
            }
            foreach (IConnectionItem i__Node in oApp.NetworkProfile.PermanentItems)
            {
                if (i__Node.InternalConnected == true)
                {
                    m_FwDimension.CDB += 5;			// # of indexes is 5 in both SNVT
							            // and NVT cases (for one point)
                    m_FwDimension.CDB += ((IApplicationItem)i__Node).Type.Length;
                }
            }

            // for MGR object
            m_FwDimension.CDB += 10;
            // for MoverProxy object
            m_FwDimension.CDB += 7;

            // for n2 points
            if ((oApp.NetworkProfile.UsedProtocolsFlag & eProtocolProfiles.N2Open) == eProtocolProfiles.N2Open)
            {
                // Reached only when the N2Open bit is set in UsedProtocolsFlag, and the returned
                // profile must be an IN2Profile for the cast to succeed.
                IN2Profile oIN2Profile = (IN2Profile)oApp.NetworkProfile.GetProtocolProfile(eProtocolProfiles.N2Open);
                // The point contents are not read; the loop only counts points at 4 bytes each.
                foreach (IN2Point oN2Point in oIN2Profile.AllN2Points)
                {
                    m_FwDimension.CDB += 4;
                }
            }
        }


        /// <summary>
        /// Adds all four areas of a child container's dimension; Increment(IContainerElement) uses
        /// it.
        /// </summary>
        private void pUpdateFwDimension(IFwDimension innerFwDimension)
        {
            m_FwDimension.CDB += innerFwDimension.CDB;
            m_FwDimension.DDB += innerFwDimension.DDB;
            m_FwDimension.SDB += innerFwDimension.SDB;
            m_FwDimension.ShDB += innerFwDimension.ShDB;
        }

        /// <summary>
        /// Merges channel entries by channel number. The first entry for a number is stored as the
        /// incoming object itself. A later one replaces it with a new ChannelInfo whose count is
        /// the sum, taking its type from the incoming entry. Example: channel 3 stored with count
        /// 1, incoming channel 3 with count 2, gives a new entry with count 3.
        /// </summary>
        private void pUpdateUsedChannels(Dictionary<int, IChannelInfo> oDictToUpdate, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannelInfo> oChannelInfoList)
        {
            int key;
            int newNumValue;

            foreach (IChannelInfo oChannelInfo in oChannelInfoList)
            {
                key = oChannelInfo.ChannelNumber;

                if (oDictToUpdate.ContainsKey(key) == false)
                {
                    oDictToUpdate.Add(key, oChannelInfo);
                }
                else
                {
                    newNumValue = oDictToUpdate[key].NumOfInstances + oChannelInfo.NumOfInstances;
                    oDictToUpdate[key] = new ChannelInfo(oChannelInfo.ChannelType,
                                                         oChannelInfo.ChannelNumber,
                                                         newNumValue);
                }
            }
        }

        /// <summary>
        /// Works like pUpdateUsedChannels but keys on SetupID. A merged entry is rebuilt from the
        /// incoming SetupValue, and its constructor derives SetupID from that value again. Example:
        /// setup 5 stored with count 2, plus one more, gives count 3.
        /// </summary>
        private void pUpdateChannelSetups(Dictionary<int, IHwObjectSetupInfo> oDictToUpdate, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IHwObjectSetupInfo> oHwObjectSetupInfoList)
        {
            int key;
            int newNumValue;

            foreach (IHwObjectSetupInfo oHwObjectSetupInfo in oHwObjectSetupInfoList)
            {
                key = oHwObjectSetupInfo.SetupID;

                if (oDictToUpdate.ContainsKey(key) == false)
                {
                    oDictToUpdate.Add(key, oHwObjectSetupInfo);
                }
                else
                {
                    newNumValue = oDictToUpdate[key].NumOfInstances + oHwObjectSetupInfo.NumOfInstances;
                    oDictToUpdate[key] = new HwObjectSetupInfo(oHwObjectSetupInfo.SetupValue,
                                                               newNumValue);
                }
            }
        }

        /// <summary>
        /// Keys on SwId.ToUpper(), so "abc" then "ABC" give one entry with count 2. The replacement
        /// keeps the incoming Name and SwId casing, here "ABC". A null SwId throws
        /// NullReferenceException at ToUpper.
        /// </summary>
        private void pUpdateAppObjectInfoDictionary(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAppObjectInfo> oAppObjectInfoList)
        {
            string key;
            int newNumValue;

            foreach (IAppObjectInfo oAppObjectInfo in oAppObjectInfoList)
            {
                key = oAppObjectInfo.SwId.ToUpper();

                if (m_oDictAppObjectInfos.ContainsKey(key) == false)
                {
                    m_oDictAppObjectInfos.Add(key, oAppObjectInfo);
                }
                else
                {
                    newNumValue = m_oDictAppObjectInfos[key].NumOfInstances + oAppObjectInfo.NumOfInstances;
                    m_oDictAppObjectInfos[key] = new AppObjectInfo(oAppObjectInfo.Name,
                                                                   oAppObjectInfo.SwId,
                                                                   newNumValue);
                }
            }
        }

        /// <summary>
        /// Follows a source chain to its deepest application item. If the source is also a target,
        /// its own source is resolved recursively, and a non-null result replaces the current one.
        /// Example: A is fed by B, B by C, and C has no source. Resolving C's null source returns
        /// null, so C itself is returned, and then returned up through B and A. Returns null when
        /// the source is null, or when nothing in the chain is an IApplicationItem.
        /// </summary>
        private IApplicationItem pGetEndPointSource(ISource oSource)
        {
            IApplicationItem oEndpointSource;
            IApplicationItem oAppItem;
            ITarget oAppItemTarget;

            if (oSource == null)
            {
                return null;
            }

            oEndpointSource = oSource as IApplicationItem;
            oAppItemTarget = oSource as ITarget;
            if (oAppItemTarget != null)
            {
                oAppItem = pGetEndPointSource(oAppItemTarget.Source);
                if (oAppItem != null)
                {
                    oEndpointSource = oAppItem;
                }
            }

            return oEndpointSource;
        }

        /// <summary>
        /// Produces a CRLF-separated summary. The list lines show whatever the ReadOnlyList's
        /// ToString yields, not the individual entries' ToString output unless that implementation
        /// calls it.
        /// </summary>
        public override string ToString()
        {
            StringBuilder oStrBuilder;

            oStrBuilder = new StringBuilder();
            oStrBuilder.Append("AppObjects Count: ");
            oStrBuilder.Append(m_nNumAppObjects.ToString());
            oStrBuilder.Append("\r\n");

            oStrBuilder.Append("Distinct AppObjects: ");
            oStrBuilder.Append(DistinctObjects.ToString());
            oStrBuilder.Append("\r\n");

            oStrBuilder.Append("Used AI Channels: ");
            oStrBuilder.Append(UsedAIChannels.ToString());
            oStrBuilder.Append("\r\n");

            oStrBuilder.Append("Used AO Channels: ");
            oStrBuilder.Append(UsedAOChannels.ToString());
            oStrBuilder.Append("\r\n");

            oStrBuilder.Append("Used DI Channels: ");
            oStrBuilder.Append(UsedDIChannels.ToString());
            oStrBuilder.Append("\r\n");

            oStrBuilder.Append("Used DO Channels: ");
            oStrBuilder.Append(UsedDOChannels.ToString());
            oStrBuilder.Append("\r\n");

            oStrBuilder.Append("AI Channel Setup: ");
            oStrBuilder.Append(AIChannelSetup.ToString());
            oStrBuilder.Append("\r\n");

            oStrBuilder.Append("AO Channel Setup: ");
            oStrBuilder.Append(AOChannelSetup.ToString());
            oStrBuilder.Append("\r\n");

            return oStrBuilder.ToString();
        }

        #region IContainerElementStatistics Members

        /// <summary>
        /// Returns the current instance, not a copy, so changes made by later Increment calls show
        /// through the same reference until the next Calculate replaces the field.
        /// </summary>
        public IFwDimension FwDimension
        {
            get { return m_FwDimension; }
        }

        /// <summary>
        /// One entry per upper-cased SwId, each with its summed instance count.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAppObjectInfo> DistinctObjects
        {
            get { return new ReadOnlyList<IAppObjectInfo>(m_oDictAppObjectInfos.Values); }
        }

        /// <summary>
        /// Virtual objects are excluded, and the counts of merged child containers are included.
        /// </summary>
        public int NumberOfObjects
        {
            get { return m_nNumAppObjects; }
        }

        /// <summary>
        /// Counts elements whose upper-cased SwID matches the predefined room sensor id, plus the
        /// counts merged from children.
        /// </summary>
        public int NumberOfRoomSensors
        {
            get { return m_nNumRoomSensors; }
        }

        /// <summary>
        /// One entry per SetupID for AI channels, with counts summed across objects and children.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IHwObjectSetupInfo> AIChannelSetup
        {
            get { return new ReadOnlyList<IHwObjectSetupInfo>(m_oDictAIChannelSetups.Values); }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IHwObjectSetupInfo> AOChannelSetup
        {
            get { return new ReadOnlyList<IHwObjectSetupInfo>(m_oDictAOChannelSetups.Values); }
        }


        /// <summary>
        /// This and the next three properties return one entry per channel number of their type,
        /// with counts of how many mapped channels used that number.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannelInfo> UsedAIChannels
        {
            get { return new ReadOnlyList<IChannelInfo>(m_oDictUsedAIChannels.Values); }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannelInfo> UsedAOChannels
        {
            get { return new ReadOnlyList<IChannelInfo>(m_oDictUsedAOChannels.Values); }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannelInfo> UsedDIChannels
        {
            get { return new ReadOnlyList<IChannelInfo>(m_oDictUsedDIChannels.Values); }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannelInfo> UsedDOChannels
        {
            get { return new ReadOnlyList<IChannelInfo>(m_oDictUsedDOChannels.Values); }
        }

        #endregion

        #region IStatisticable Members

        /// <summary>
        /// IDeviceApplication is tested first, so an element implementing both interfaces takes
        /// only the device path and gets no network or SNVT figures. An element implementing
        /// neither skips both branches, but its AppElements are still walked.
        /// </summary>
        public void Calculate()
        {
            IDeviceApplication oDeviceApp;
            IApplication oApp;
            IStructType oStructType;

            pClearStatistics();
            if (m_oContainerElement is IDeviceApplication)
            {
                oDeviceApp = (IDeviceApplication)m_oContainerElement;
                // trends
                if ((oDeviceApp.TrendContainer != null) && 
                    (oDeviceApp.TrendContainer.Trends != null))
                {
                    // Left at zero when the trend container or its list is null.
                    m_nNumTrends = oDeviceApp.TrendContainer.Trends.Count;
                }

                // events
                // send / receive
                m_nNumEvents += oDeviceApp.Events.Count;
            }
            else if (m_oContainerElement is IApplication)
            {
                oApp = (IApplication)m_oContainerElement;

                // complete Application fw dimensions with additional objects stuff
                pCompleteFwDimension(oApp);

                // network points
                m_nNumCP = oApp.NetworkProfile.PermanentItems.Count;
                // CP and NV counts are the plain sizes of the permanent and volatile item lists,
                // whether or not each item is internally connected.
                m_nNumNV = oApp.NetworkProfile.VolatilesItems.Count;
                foreach (INetworkItem oNetworkItem in oApp.NetworkProfile.NetworkItems)
                {
                    // Every network item's type is recorded here, whether or not it is structured.
                    m_UsedSNVTs.Add(oNetworkItem.Type.NumericID.ToString());

                    // struct, array
                    oStructType = oNetworkItem.Type as IStructType;
                    // Types that are not IStructType count as neither struct nor array.
                    if (oStructType != null)
                    {
                        if (oStructType.IsArray == true)
                        {
                            m_nNumArray++;
                        }
                        else
                        {
                            m_nNumStruct++;
                        }
                    }
                }
            }

            // Runs for every container kind, after the branch-specific figures are set.
            foreach (IApplicationElement oAppElement in m_oContainerElement.AppElements)
            {
                IContainerElement oInnerContainer = oAppElement as IContainerElement;

                // The child is recalculated before merging, because Increment(IContainerElement)
                // reads the child's Statistics as they stand.
                if (oInnerContainer != null)
                {
                    /// NOTE: This code here will probably never be reached, because currently there is no
                    /// child aggregation of containers, the MacroEditor results have always a flat structure...
                    oInnerContainer.Statistics.Calculate();

                    // translate statistic data of actual Object
                    Increment(oInnerContainer);
                }
                else
                {
                    // Leaf elements add their own object count, memory figures, distinct id and
                    // channels.
                    Increment(oAppElement);
                }
            }
        }


        /// <summary>
        /// Virtual objects add nothing at all. Every other element is cast to IAppObject and must
        /// implement it, or an InvalidCastException is thrown.
        /// </summary>
        public void Increment(IApplicationElement oApplicationElement)
        {
            if (oApplicationElement is IVirtualObject == false)
            {
                m_nNumAppObjects++;
                IAppObject appObject = (IAppObject)oApplicationElement;

                // fw dimension
                if (appObject is IMemoryVariableObject)
                {
                    IMemoryVariableObject memVarObj = (IMemoryVariableObject)appObject;
                    // UpdateFwDimension runs first so that VariableFwDimension is current. Only
                    // its CDB and DDB are added, on top of the object's own four areas.
                    memVarObj.UpdateFwDimension();
                    m_FwDimension.CDB += memVarObj.VariableFwDimension.CDB;
                    m_FwDimension.DDB += memVarObj.VariableFwDimension.DDB;
                }

                m_FwDimension.CDB += appObject.FwDimension.CDB;
                m_FwDimension.DDB += appObject.FwDimension.DDB;
                m_FwDimension.SDB += appObject.FwDimension.SDB;
                m_FwDimension.ShDB += appObject.FwDimension.ShDB;

                // fw predefined objects
                if (oApplicationElement.SwID.ToUpper() == "O_NRMSENS_ID")
                {
                    // SwID is upper-cased before the comparison, so any casing of the room sensor
                    // id counts.
                    m_nNumRoomSensors++;
                }

                ITarget oAppItemTarget = null;
                IApplicationItem oAppItem = null;
                // A single-item list is used so the same merge routine serves both leaf objects
                // and child containers; the new info starts at count 1.
                IList<IAppObjectInfo> mList = new List<IAppObjectInfo>(1);
                IAppObjectInfo oAppObjectInfo = new AppObjectInfo(oApplicationElement.Name, oApplicationElement.SwID);
                mList.Add(oAppObjectInfo);
                pUpdateAppObjectInfoDictionary(new ReadOnlyList<IAppObjectInfo>(mList));

                // Only hardware objects contribute channels and setups.
                IHwObject oHwObject = oApplicationElement as IHwObject;
                if (oHwObject != null)
                {
                    foreach (IChannelSetup oChannelSetup in oHwObject.MappedChannels)
                    {
                        // IO channels
                        IInput oIOChannelInput = oChannelSetup.ChannelInput;
                        // The channel number comes from the setup unless a permanent item feeds
                        // the channel input.
                        int numChannel = oChannelSetup.ChannelNumber;
                        if (oIOChannelInput != null)
                        {
                            // check for global variable
                            oAppItemTarget = oIOChannelInput as ITarget;
                            oAppItem = pGetEndPointSource(oAppItemTarget.Source);
                            if ((oAppItem != null) &&
                                (oAppItem.IsPermanent == true))
                            {
                                // A permanent item's value replaces the configured number; the
                                // cast truncates toward zero, so 3.7 gives channel 3.
                                numChannel = (int)oAppItem.Value.ToSingle();
                            }
                        }

                        IList<IChannelInfo> oChannelInfoList = new List<IChannelInfo>(1);
                        // Each mapped channel counts once.
                        IChannelInfo oChannelInfo = new ChannelInfo(oChannelSetup.ChannelType, numChannel);
                        oChannelInfoList.Add(oChannelInfo);

                        // setup
                        if (oChannelSetup.Setup != null)
                        {
                            // The configured setup is used when it is an IEnumValue, otherwise
                            // null.
                            IEnumValue oEnumValue = oChannelSetup.Setup as IEnumValue;
                            // check setup input
                            IInput oSetupInput = oChannelSetup.SetupInput;
                            if (oSetupInput != null)
                            {
                                // check for global variable
                                oAppItemTarget = oSetupInput as ITarget;
                                oAppItem = pGetEndPointSource(oAppItemTarget.Source);
                                if ((oAppItem != null) &&
                                    (oAppItem.IsPermanent == true))
                                {
                                    // A permanent item feeding the setup input overrides the
                                    // configured enum value.
                                    oEnumValue = oAppItem.Value as IEnumValue;
                                }
                            }

                            IHwObjectSetupInfo oHwSetupInfo = new HwObjectSetupInfo(oEnumValue);
                            IList<IHwObjectSetupInfo> oHwSetupInfoList = new List<IHwObjectSetupInfo>(1);
                            oHwSetupInfoList.Add(oHwSetupInfo);
                            
                            // Setups are recorded only for AI and AO channels; setups on other
                            // channel types are not kept.
                            switch(oChannelSetup.ChannelType)
                            {
                                case eChannelSetupType.AI:
                                    pUpdateChannelSetups(m_oDictAIChannelSetups, new ReadOnlyList<IHwObjectSetupInfo>(oHwSetupInfoList));
                                    break;
                                case eChannelSetupType.AO:
                                    pUpdateChannelSetups(m_oDictAOChannelSetups, new ReadOnlyList<IHwObjectSetupInfo>(oHwSetupInfoList));
                                    break;
                            }

                        }

                        // Channel types other than AI, AO, DI and DO are not counted.
                        switch(oChannelSetup.ChannelType)
                        {
                            case eChannelSetupType.AI:
                                pUpdateUsedChannels(m_oDictUsedAIChannels, new ReadOnlyList<IChannelInfo>(oChannelInfoList));
                                break;
                            case eChannelSetupType.AO:
                                pUpdateUsedChannels(m_oDictUsedAOChannels, new ReadOnlyList<IChannelInfo>(oChannelInfoList));
                                break;
                            case eChannelSetupType.DI:
                                pUpdateUsedChannels(m_oDictUsedDIChannels, new ReadOnlyList<IChannelInfo>(oChannelInfoList));
                                break;
                            case eChannelSetupType.DO:
                                pUpdateUsedChannels(m_oDictUsedDOChannels, new ReadOnlyList<IChannelInfo>(oChannelInfoList));
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Merges a child's already computed statistics into this instance. The child's Statistics
        /// must be an IApplicationStatistics. UsedSNVTs is not merged; every other figure is either
        /// summed or merged through the dictionary helpers.
        /// </summary>
        public void Increment(IContainerElement oContainerElement)
        {
            IApplicationStatistics oStatistics = (IApplicationStatistics)oContainerElement.Statistics;

            // update fw dimension
            pUpdateFwDimension(oStatistics.FwDimension);

            // update the used io & setup channels
            pUpdateUsedChannels(m_oDictUsedAIChannels, oStatistics.UsedAIChannels);
            pUpdateUsedChannels(m_oDictUsedAOChannels, oStatistics.UsedAOChannels);
            pUpdateUsedChannels(m_oDictUsedDIChannels, oStatistics.UsedDIChannels);
            pUpdateUsedChannels(m_oDictUsedDOChannels, oStatistics.UsedDOChannels);

            // add the AppObject/DistinctObjects numbers
            m_nNumAppObjects += oStatistics.NumberOfObjects;
            // Distinct ids merge on their upper-cased SwId, so a child's entries join matching
            // ones here and their counts are added.
            pUpdateAppObjectInfoDictionary(oStatistics.DistinctObjects);

            // update channel setups
            pUpdateChannelSetups(m_oDictAIChannelSetups, oStatistics.AIChannelSetup);
            pUpdateChannelSetups(m_oDictAOChannelSetups, oStatistics.AOChannelSetup);

            // add all other inner values
            m_nNumArray += oStatistics.NumberOfArrayPoints;
            // The child's permanent and volatile point counts are added to this container's own
            // counts.
            m_nNumCP += oStatistics.NumberOfPermanentPoints;
            m_nNumEvents += oStatistics.NumberOfEvents;
            m_nNumNV += oStatistics.NumberOfVolatilePoints;
            m_nNumStruct += oStatistics.NumberOfStructuredPoints;
            m_nNumTrends += oStatistics.NumberOfTrends;
            m_nNumRoomSensors += oStatistics.NumberOfRoomSensors;
        }

        #endregion

        #region IApplicationStatistics Members

        /// <summary>
        /// Returns the live list built during Calculate for an IApplication; it is empty for other
        /// elements.
        /// </summary>
        public ITypeInfoList UsedSNVTs
        {
            get { return m_UsedSNVTs; }
        }

        /// <summary>
        /// Counts network items whose type is an array struct.
        /// </summary>
        public int NumberOfArrayPoints
        {
            get { return m_nNumArray; }
        }

        public int NumberOfEvents
        {
            get { return m_nNumEvents; }
        }

        /// <summary>
        /// Size of the permanent item list, plus the counts merged from children.
        /// </summary>
        public int NumberOfPermanentPoints
        {
            get { return m_nNumCP; }
        }

        public int NumberOfStructuredPoints
        {
            // Counts network items whose type is a struct but not an array.
            get { return m_nNumStruct; }
        }

        public int NumberOfTrends
        {
            get { return m_nNumTrends; }
        }

        /// <summary>
        /// Size of the volatile item list, plus the counts merged from children.
        /// </summary>
        public int NumberOfVolatilePoints
        {
            get { return m_nNumNV; }
        }


        #endregion

        #region Internal Classes
        
        /// <summary>
        /// A channel entry with no setters; merging creates a new instance instead of changing a
        /// stored one.
        /// </summary>
        internal class ChannelInfo : IChannelInfo
        {
            #region Members

            private eChannelSetupType m_eChannelType;
            private int m_nChannelNumber;
            private int m_nNumOfInstances;

            #endregion

            #region Constructors

            internal ChannelInfo(eChannelSetupType eChannelType, int nChannelNumber, int nNumOfInstances)
            {
                m_eChannelType = eChannelType;
                m_nChannelNumber = nChannelNumber;
                m_nNumOfInstances = nNumOfInstances;
            }

            /// <summary>
            /// A single use, so the count starts at 1.
            /// </summary>
            internal ChannelInfo(eChannelSetupType eChannelType, int nChannelNumber)
                :
                this(eChannelType, nChannelNumber, 1)
            {
            }
            #endregion

            #region IChannelInfo Members

            public int ChannelNumber
            {
                get { return m_nChannelNumber; }
            }

            public eChannelSetupType ChannelType
            {
                get { return m_eChannelType; }
            }

            public int NumOfInstances
            {
                get { return m_nNumOfInstances; }
            }

            #endregion

            #region Overrides

            /// <summary>
            /// Formats the entry as type, channel number and count on one line.
            /// </summary>
            public override string ToString()
            {
                StringBuilder oStrBuilder;

                oStrBuilder = new StringBuilder();
                oStrBuilder.Append("Type: ");
                oStrBuilder.Append(m_eChannelType.ToString());
                oStrBuilder.Append("; ");
                oStrBuilder.Append("Channel#: ");
                oStrBuilder.Append(m_nChannelNumber.ToString());
                oStrBuilder.Append("; ");
                oStrBuilder.Append("Count: ");
                oStrBuilder.Append(m_nNumOfInstances.ToString());

                return oStrBuilder.ToString();
            }
            #endregion
        }

        /// <summary>
        /// Equality and hash use the exact SwId, which is case-sensitive, while the statistics
        /// dictionary merges ids case-insensitively through ToUpper.
        /// </summary>
        internal class AppObjectInfo : IAppObjectInfo
        {
            #region Members

            private string m_strName;
            private string m_strSwId;
            private int m_nNumOfInstances;

            #endregion


            #region Constructors

            /// <summary>
            /// A single occurrence, so the count starts at 1.
            /// </summary>
            public AppObjectInfo(string strName, string strSwId)
            {
                m_strName = strName;
                m_strSwId = strSwId;
                m_nNumOfInstances = 1;
            }

            public AppObjectInfo(string strName, string strSwId, int nNumOfInstances)
            {
                m_strName = strName;
                m_strSwId = strSwId;
                m_nNumOfInstances = nNumOfInstances;
            }
            #endregion

            #region IAppObjectInfo Members

            public string Name
            {
                get { return m_strName; }
            }

            public string SwId
            {
                get { return m_strSwId; }
            }

            #endregion

            #region IComparable Members

            /// <summary>
            /// Orders entries by SwId with string.CompareTo, which compares using the current
            /// culture.
            /// </summary>
            public int CompareTo(object obj)
            {
                IAppObjectInfo appObjectInfo = (IAppObjectInfo)obj;

                return this.SwId.CompareTo(appObjectInfo.SwId);
            }

            #endregion

            #region IComparable Members

            public override bool Equals(object obj)
            {
                IAppObjectInfo appObjectInfo = (IAppObjectInfo)obj;

                return this.m_strSwId.Equals(appObjectInfo.SwId);
            }

            public override int GetHashCode()
            {
                return this.m_strSwId.GetHashCode();
            }

            #endregion

            #region IAppObjectInfo Members


            /// <summary>
            /// Settable, but the merge helpers replace entries instead of using this setter.
            /// </summary>
            public int NumOfInstances
            {
                get { return m_nNumOfInstances; }
                set { m_nNumOfInstances = value; }
            }

            #endregion

            #region Methods

            public override string ToString()
            {
                StringBuilder oStrBuilder;

                oStrBuilder = new StringBuilder();
                oStrBuilder.Append("Name: \"");
                oStrBuilder.Append(m_strName);
                oStrBuilder.Append("\"; ");
                oStrBuilder.Append("SwID: \"");
                oStrBuilder.Append(m_strSwId);
                oStrBuilder.Append("\"; ");
                oStrBuilder.Append("Count: ");
                oStrBuilder.Append(m_nNumOfInstances.ToString());

                return oStrBuilder.ToString();
            }
            #endregion
        }

        /// <summary>
        /// Pairs a setup enum value with its use count; SetupID is fixed from the value's ToNumeric
        /// when the object is built.
        /// </summary>
        internal class HwObjectSetupInfo : IHwObjectSetupInfo
        {
            #region Members

            int m_nSetupID;
            int m_nNumOfInstances;
            IEnumValue m_oSetupValue;
            #endregion

            #region Constructors

            /// <summary>
            /// A single use, so the count starts at 1.
            /// </summary>
            public HwObjectSetupInfo(IEnumValue oSetupValue)
                :
                this(oSetupValue, 1)
            {
            }

            public HwObjectSetupInfo(IEnumValue oSetupValue, int nNumOfInstances)
            {
                // ToNumeric is called on the given value here, so it must not be null.
                m_nSetupID = oSetupValue.ToNumeric();
                m_oSetupValue = oSetupValue;
                m_nNumOfInstances = nNumOfInstances;
            }
            #endregion

            #region IHwObjectSetupInfo Members

            public int NumOfInstances
            {
                get { return m_nNumOfInstances; }
                set { m_nNumOfInstances = value; }
            }

            public int SetupID
            {
                get { return m_nSetupID; }
            }

            public IEnumValue SetupValue
            {
                get { return m_oSetupValue; }
            }

            #endregion

            #region Methods

            public override string ToString()
            {
                StringBuilder oStrBuilder;

                oStrBuilder = new StringBuilder();
                oStrBuilder.Append("Setup ID: ");
                oStrBuilder.Append(m_nSetupID.ToString());
                oStrBuilder.Append("; ");
                oStrBuilder.Append("Setup Value: ");
                // Shows the enum value's own string form next to its numeric id.
                oStrBuilder.Append(m_oSetupValue.ToString());
                oStrBuilder.Append("; ");
                oStrBuilder.Append("Count: ");
                oStrBuilder.Append(m_nNumOfInstances.ToString());

                return oStrBuilder.ToString();
            }
            #endregion
        }

        #endregion
    }
}
