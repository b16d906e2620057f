/*
 * Reads trend definitions for format 6.0.0 and later, where every device application is an
 * explicit DeviceApplication element with its own Key and Device child. Parse visits the
 * applications in document order. For each one that has a Trends_Area, it passes the key, device
 * name and firmware version to ptParseTrendsArea. That method adds a trend container, then the
 * trends with their optional start and stop conditions. Then, when the builder grants one, it adds
 * the trend event with its priorities, states, notifications and parameters. The ptConvert helpers
 * turn attribute text into enum members by name.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;

using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Events;
using JALBERIO.Common.Services;
using JALBERIO.Common.Trends;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;

using JALBERIO.Utilities.Generics;


namespace JALBERIO.FX.Applications.Data
{
    public class TrendsParserV6 : ISectionParser
    {
        #region ISectionParser Members
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.Trends; }
        }

        public System.Version FromVersion
        {
            // Starts where TrendsParserV4 ends, at format 6.0.0.
            get { return new System.Version(6, 0, 0); }
        }

        public System.Version ToVersion
        {
            get { return new System.Version(int.MaxValue, int.MaxValue, int.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            ITrendsBuilder oTrendsBuilder = oUnknownBuilder.QueryInterface<ITrendsBuilder>();

            // Returns before any event is raised when the builder lacks ITrendsBuilder.
            if (oTrendsBuilder == null)
                return;

            // Counts DeviceApplication elements from 1; the count goes only to the TrendsBegin
            // event, while builder calls use the Key attribute.
            int nDevAppID = 0;
            XPathNavigator xNav = oXPathDocument.CreateNavigator();

            XPathNodeIterator oDevAppIterator = xNav.Select("Configuration/DeviceApplications/DeviceApplication");
            while (oDevAppIterator.MoveNext())
            {
                // Counted for every application, including those without trends, so the event
                // number is the application's position: the third DeviceApplication reports 3 even
                // if the first two have no Trends_Area.
                ++nDevAppID;

                string strDevAppKey = oDevAppIterator.Current.GetAttribute("Key", "");

                // Parse the Device section to get device Qualifiers          
                XPathNavigator oDeviceNavigator = oDevAppIterator.Current.SelectSingleNode("Device");
                // Each DeviceApplication must have a Device child; its Name and FwVersion
                // attributes feed the trend event that is created later.
                string strDeviceQualifier = oDeviceNavigator.GetAttribute("Name", "");
                string strFwVersion = oDeviceNavigator.GetAttribute("FwVersion", "");

                XPathNavigator oTrendsNavigator = oDevAppIterator.Current.SelectSingleNode("Trends_Area");

                // Applications without a Trends_Area raise no event and add no container.
                if (oTrendsNavigator != null)
                {
                    if (oParseEventHandler != null)
                        oParseEventHandler.HandleEvent(eParseEvent.TrendsBegin, nDevAppID);

                    ptParseTrendsArea(oTrendsBuilder, oTrendsNavigator, strDevAppKey, strDeviceQualifier, strFwVersion);
                }
            }
        }
        #endregion

        /// <summary>
        /// Enum.Parse matches the text to a member name, case-sensitively, and also accepts numeric
        /// text; an empty or unknown name throws ArgumentException and ends the parse. The next two
        /// helpers behave the same way.
        /// </summary>
        protected eTriggerConditionType ptConvertStringToTriggerConditionType(string strTriggerType)
        {
            eTriggerConditionType eTrigType = (eTriggerConditionType)System.Enum.Parse(typeof(eTriggerConditionType), strTriggerType);

            return eTrigType;
        }

        protected eTrendMode ptConvertStringToTrendMode(string strTrendMode)
        {
            eTrendMode eMode = (eTrendMode)System.Enum.Parse(typeof(eTrendMode), strTrendMode);

            return eMode;
        }

        protected eMeasureSystem ptConvertStringToMeasureSystem(string strUoM)
        {
            eMeasureSystem eMeasurSys = (eMeasureSystem)System.Enum.Parse(typeof(eMeasureSystem), strUoM);

            return eMeasurSys;
        }

        /// <summary>
        /// Adds one trend container for the device application, then its trends, then its trend
        /// event. The key comes as given from the Key attribute, not built from a number as in the
        /// format 4 parser.
        /// </summary>
        protected void ptParseTrendsArea(ITrendsBuilder oTrendsBuilder,
                                         XPathNavigator oNavigatorTrendArea,
                                         string strDevAppKey,
                                         string strDeviceID,
                                         string strFwVersion)
        {
            //<Trends_Area TrendUoM="US">                        
            //    <Trends>
            //        <Trend ItemKey="x001" SamplePeriod="15" DisplayName="Trend000001" TrendMode="Equipment">
            //           <StartCondition ItemKey="x001" TriggerType="DigitalRight" Value="1" />
            //        </Trend>
            //        <Trend ItemKey="x002" SamplePeriod="15" DisplayName="Trend000002" TrendMode="Equipment">
            //           <StopCondition ItemKey="x002" TriggerType="DigitalLeft" Value="0" />
            //        </Trend>
            //    </Trends>
            //    <TrendEvent>                            
            //        <NotificationPriorities>
            //            <NotificationPriority ServiceID="3" Priority="1" />
            //            <NotificationPriority ServiceID="4" Priority="3" />
            //            <NotificationPriority ServiceID="5" Priority="9" />
            //        </NotificationPriorities>
            //        <States>
            //           <State DisplayName="OutOfRange" Broadcast="0">
            //              <Notifications>
            //                   <Notification ServiceID="3" Message="ALARM MESSAGE" DestinationKey="3422" />
            //              </Notifications>
            //              <Parameters>
            //                   <Param Key="TrendPoint" Value="TestCount" />
            //              </Parameters>
            //           </State>
            //           <State DisplayName="Error" Broadcast="1" />
            //        </States>
            //    </TrendEvent>
            //</Trends_Area>

            string strTrendMeasureSystem = oNavigatorTrendArea.GetAttribute("TrendUoM", "");
            // TrendUoM must name an eMeasureSystem member, otherwise the helper throws before the
            // container is added.
            eMeasureSystem eTrendMeasSystem = ptConvertStringToMeasureSystem(strTrendMeasureSystem);

            oTrendsBuilder.AddTrendContainer(strDevAppKey, eTrendMeasSystem);

            XPathNodeIterator oTrendsIterator = oNavigatorTrendArea.Select("Trends/Trend");

            while (oTrendsIterator.MoveNext())
            {
                string strItemKey = oTrendsIterator.Current.GetAttribute("ItemKey", "");
                string strDisplayName = oTrendsIterator.Current.GetAttribute("DisplayName", "");
                string strTrendMode = oTrendsIterator.Current.GetAttribute("TrendMode", "");
                string strSamplePeriod = oTrendsIterator.Current.GetAttribute("SamplePeriod", "");

                eTrendMode eMode = ptConvertStringToTrendMode(strTrendMode);
                // SamplePeriod must be integer text; Convert.ToInt32 throws FormatException on
                // empty or non-numeric text.
                int nSamplePeriod = System.Convert.ToInt32(strSamplePeriod);

                // The returned handle is how this trend's start and stop conditions are attached
                // below.
                IHandle<ITrend> oHandleTrend = oTrendsBuilder.AddTrend(strDevAppKey, strDisplayName, eMode, nSamplePeriod, strItemKey);

                XPathNavigator oStartConditionNavigator = oTrendsIterator.Current.SelectSingleNode("StartCondition");

                if (oStartConditionNavigator != null)
                {
                    ptParseTrendCondition(oStartConditionNavigator, true, oHandleTrend, oTrendsBuilder);
                }

                // The same variable is reused for StopCondition; a trend may have either
                // condition, both or none.
                oStartConditionNavigator = oTrendsIterator.Current.SelectSingleNode("StopCondition");

                if (oStartConditionNavigator != null)
                {
                    ptParseTrendCondition(oStartConditionNavigator, false, oHandleTrend, oTrendsBuilder);
                }
            }

            // The event is created only after all trends. If the builder returns null, the
            // TrendEvent element is skipped even when present.
            IHandle<ITrendEvent> oHandleTrendEvent = oTrendsBuilder.TryAddTrendEvent(strDevAppKey, strDeviceID, strFwVersion);
            if (oHandleTrendEvent != null)
            {
                //<TrendEvent>
                //        <NotificationPriorities>
                //            <NotificationPriority ServiceID="3" Priority="1" />
                //            <NotificationPriority ServiceID="4" Priority="3" />
                //            <NotificationPriority ServiceID="5" Priority="9" />
                //        </NotificationPriorities>
                //        <States>
                //           <State DisplayName="OutOfRange" Broadcast="0">
                //              <Notifications>
                //                   <Notification ServiceID="3" Message="ALARM MESSAGE" DestinationKey="3422" />
                //              </Notifications>
                //              <Parameters>
                //                   <Param Key="TrendPoint" Value="TestCount" />
                //              </Parameters>
                //           </State>
                //           <State DisplayName="Error" Broadcast="1" />
                //        </States>
                //    </TrendEvent>

                XPathNavigator oTrendEventNavigator = oNavigatorTrendArea.SelectSingleNode("TrendEvent");

                if (oTrendEventNavigator != null)
                {
                    ptParseTrendEvent(strDevAppKey, oTrendEventNavigator, oTrendsBuilder, oHandleTrendEvent);
                }
            }
        }

        /// <summary>
        /// Collects every NotificationPriority into one list and passes it in a single call, then
        /// walks each State, adding its notifications and parameters after the state itself.
        /// </summary>
        protected void ptParseTrendEvent(string strDevAppKey, XPathNavigator oNavigatorTrendEvent, ITrendsBuilder oTrendsBuilder, IHandle<ITrendEvent> oHandleTrendEvent)
        {
            XPathNodeIterator oNotificationPrioritiesIterator = oNavigatorTrendEvent.Select("NotificationPriorities/NotificationPriority");

            System.Collections.Generic.IList<INameValueCouple<int, eServiceType>> oNotificationPriorityList =
                new System.Collections.Generic.List<INameValueCouple<int, eServiceType>>();

            while (oNotificationPrioritiesIterator.MoveNext())
            {
                string strServiceID = oNotificationPrioritiesIterator.Current.GetAttribute("ServiceID", "");
                string strPriority = oNotificationPrioritiesIterator.Current.GetAttribute("Priority", "");

                eServiceType eServType = JALBERIO.Common.Items.Converter.GetServiceType(strServiceID);
                NameValueCouple<int, eServiceType> oPriorityOverride = 
                                new NameValueCouple<int, eServiceType>(eServType, System.Convert.ToInt32(strPriority));

                oNotificationPriorityList.Add(oPriorityOverride);
            }

            // This is called even when no priorities are listed, with an empty list.
            oTrendsBuilder.UpdateTrendEventNotificationPriority(oHandleTrendEvent, oNotificationPriorityList);

            XPathNodeIterator oStatesIterator = oNavigatorTrendEvent.Select("States/State");

            while (oStatesIterator.MoveNext())
            {
                string strStateDisplayName = oStatesIterator.Current.GetAttribute("DisplayName", "");
                // Only the exact text "1" turns broadcast on; a missing attribute or any other
                // value leaves it off.
                bool bBroadcast = (oStatesIterator.Current.GetAttribute("Broadcast", "") == "1");

                // The state is registered before its notifications and parameters, which refer to
                // it by display name.
                oTrendsBuilder.UpdateTrendEventState(oHandleTrendEvent, strStateDisplayName, bBroadcast);

                XPathNodeIterator oNotificationsIterator = oStatesIterator.Current.Select("Notifications/Notification");

                while (oNotificationsIterator.MoveNext())
                {
                    eServiceType eServType;

                    string strServiceID = oNotificationsIterator.Current.GetAttribute("ServiceID", "");
                    string strMessage = oNotificationsIterator.Current.GetAttribute("Message", "");
                    string strDestinationID = oNotificationsIterator.Current.GetAttribute("DestinationKey", "");

                    // Attempt to convert the string to a ServiceType
                    eServType = JALBERIO.Common.Items.Converter.GetServiceType(strServiceID);                    

                    // Notifications are added in document order under the state's display name.
                    oTrendsBuilder.AddTrendEventStateNotification(oHandleTrendEvent, strStateDisplayName, eServType, strMessage, strDestinationID);
                }

                XPathNodeIterator oParametersIterator = oStatesIterator.Current.Select("Parameters/Param");

                while (oParametersIterator.MoveNext())
                {
                    string strKey = oParametersIterator.Current.GetAttribute("Key", "");
                    string strValue = oParametersIterator.Current.GetAttribute("Value", "");

                    // Each Param is attached to the state as a text key and a text value, with no
                    // conversion.
                    oTrendsBuilder.UpdateTrendEventStateParameter(oHandleTrendEvent, strStateDisplayName, strKey, strValue);
                }
            }
        }

        /// <summary>
        /// Reads one StartCondition or StopCondition element and attaches it to the trend;
        /// bStartCondition chooses between AddStartCondition and AddStopCondition.
        /// </summary>
        protected void ptParseTrendCondition(XPathNavigator oNavigatorCondition,
                                             bool bStartCondition,
                                             IHandle<ITrend> oHandleTrend,
                                             ITrendsBuilder oTrendsBuilder)
        {
            //<StartCondition ItemKey="x001" TriggerType="DigitalRight" Value="1" />
            string strItemKey = oNavigatorCondition.GetAttribute("ItemKey", "");
            string strTriggerType = oNavigatorCondition.GetAttribute("TriggerType", "");
            string strValue = oNavigatorCondition.GetAttribute("Value", "");

            eTriggerConditionType eTriggerType = ptConvertStringToTriggerConditionType(strTriggerType);
            // Value must be 0 to 255: Convert.ToByte throws OverflowException above that range and
            // FormatException on non-numeric text.
            byte byValue = System.Convert.ToByte(strValue);

            if (bStartCondition)
                oTrendsBuilder.AddStartCondition(oHandleTrend, strItemKey, eTriggerType, byValue);
            else
                oTrendsBuilder.AddStopCondition(oHandleTrend, strItemKey, eTriggerType, byValue);
        }
    }
}
