/*
 * Reads trend definitions for formats 4.0.0 to 5.x and feeds them to the trends builder. The main
 * Configuration and each SlaveConfigurations/Configuration are treated as device applications,
 * numbered from 1 in document order. Each one that has a Trends_Area is parsed by
 * ptParseTrendsArea under the key D plus its number. That method adds a trend container, then each
 * trend with its optional start and stop conditions. Then, if the builder grants a trend event, it
 * adds that event's notification priorities, states, notifications and parameters. The ptConvert
 * helpers turn attribute text into enum members by name.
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
    public class TrendsParserV4 : ISectionParser
    {
        #region ISectionParser Members
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.Trends; }
        }

        public System.Version FromVersion
        {
            get { return new System.Version(4, 0, 0); }
        }

        public System.Version ToVersion
        {
            // Ends at 5.x; format 6.0.0 and later belong to TrendsParserV6.
            get { return new System.Version(5, int.MaxValue, int.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            ITrendsBuilder oTrendsBuilder = oUnknownBuilder.QueryInterface<ITrendsBuilder>();

            // Returns before any event is raised when the builder lacks ITrendsBuilder.
            if (oTrendsBuilder == null)
                return;
  
            // The main configuration is device application 1; each slave below increments this
            // number before its own area is parsed.
            int nDevAppID = 1;

            XPathNavigator xNav = oXPathDocument.CreateNavigator();
            XPathNavigator oConfigurationNavigator = xNav.SelectSingleNode("Configuration");
            // Device and firmware are read for every application but used only when that
            // application's trend event is created.
            string strDeviceQualifier = Utility.GetXmlElementValue(oConfigurationNavigator, "Device");
            string strFwVersion = Utility.GetXmlElementValue(oConfigurationNavigator, "FWVersion");

            XPathNavigator oTrendsNavigator = xNav.SelectSingleNode("Configuration/Trends_Area");
            // Without a Trends_Area the main configuration raises no TrendsBegin event and adds no
            // container, but slave numbering still starts at 2.
            if (oTrendsNavigator != null)
            {
                if (oParseEventHandler != null)
                    oParseEventHandler.HandleEvent(eParseEvent.TrendsBegin, nDevAppID);

                ptParseTrendsArea(oTrendsBuilder, oTrendsNavigator, nDevAppID, strDeviceQualifier, strFwVersion);
            }

            XPathNodeIterator oTrendSlavesIterator = xNav.Select("Configuration/SlaveConfigurations/Configuration");
            while (oTrendSlavesIterator.MoveNext())
            {
                // Incremented for every slave, with or without trends; with two slaves where only
                // the second has a Trends_Area, that area is parsed as D3.
                ++nDevAppID;

                // Replaces the main configuration's values, so each slave's trend event gets its
                // own device and firmware.
                strDeviceQualifier = Utility.GetXmlElementValue(oTrendSlavesIterator.Current, "Device");
                strFwVersion = Utility.GetXmlElementValue(oTrendSlavesIterator.Current, "FWVersion");
                oTrendsNavigator = oTrendSlavesIterator.Current.SelectSingleNode("Trends_Area");
                if (oTrendsNavigator != null)
                {
                    if (oParseEventHandler != null)
                        oParseEventHandler.HandleEvent(eParseEvent.TrendsBegin, nDevAppID);

                    ptParseTrendsArea(oTrendsBuilder, oTrendsNavigator, nDevAppID, strDeviceQualifier, strFwVersion);
                }
            }
        }
        #endregion

        /// <summary>
        /// Enum.Parse matches the text to a member name, case-sensitively, and also accepts numeric
        /// text; an empty or unknown name throws ArgumentException and ends the parse. The two
        /// helpers below work the same way for trend mode and measure system.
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
        /// event, in that order. The trend event is created only after every trend of the area has
        /// been added.
        /// </summary>
        protected void ptParseTrendsArea(ITrendsBuilder oTrendsBuilder,
                                         XPathNavigator oNavigatorTrendArea,
                                         int nDevAppID,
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

            string strDevAppKey = "D" + nDevAppID.ToString();

            string strTrendMeasureSystem = oNavigatorTrendArea.GetAttribute("TrendUoM", "");
            // TrendUoM must name an eMeasureSystem member, otherwise the helper throws before the
            // container is added.
            eMeasureSystem eTrendMeasSystem = ptConvertStringToMeasureSystem(strTrendMeasureSystem);

            // The container key is D followed by the application number, for example D2 for the
            // first slave; AddTrend and TryAddTrendEvent below use the same key.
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

            // If the builder returns null, the TrendEvent element is not read at all, even when it
            // is present.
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
        /// walks each State. Each state is registered first, because its notifications and
        /// parameters are added afterwards by referring to its display name.
        /// </summary>
        protected void ptParseTrendEvent(string strDevAppKey, XPathNavigator oNavigatorTrendEvent, ITrendsBuilder oTrendsBuilder, IHandle<ITrendEvent> oHandleTrendEvent)
        {
            XPathNodeIterator oNotificationPrioritiesIterator = oNavigatorTrendEvent.Select("NotificationPriorities/NotificationPriority");

            System.Collections.Generic.IList < INameValueCouple < int, eServiceType >> oNotificationPriorityList =
                new System.Collections.Generic.List<INameValueCouple<int, eServiceType>>();

            while (oNotificationPrioritiesIterator.MoveNext())
            {
                string strServiceID = oNotificationPrioritiesIterator.Current.GetAttribute("ServiceID", "");
                string strPriority = oNotificationPrioritiesIterator.Current.GetAttribute("Priority", "");

                // ServiceID text goes through the same Converter.GetServiceType lookup that the
                // services parser applies to element names.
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
