/*
 * Builds trend containers keyed by device application key, each with a measure system. Trends are
 * added with start and stop trigger conditions, and trend events carry state notifications, state
 * parameters and notification priorities. The handles returned by AddTrend and TryAddTrendEvent
 * are what the later calls on that trend or event take, so those calls come after the add that
 * produced the handle.
 */
using System.Collections.Generic;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Events;
using JALBERIO.Common.Services;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Application.Data
{
    public interface ITrendsBuilder : IUnknownBuilder
    {
        void AddTrendContainer(string strDevAppKey, eMeasureSystem MeasureSystem);
        IHandle<ITrend> AddTrend(string strDevAppKey, string strDisplayName, eTrendMode TrendMode, int nSamplePeriod, string strItemKey);
        void AddStartCondition(IHandle<ITrend> oHandleTrend, string strItemKey, eTriggerConditionType TriggerConditionType, byte nValue);
        void AddStopCondition(IHandle<ITrend> oHandleTrend, string strItemKey, eTriggerConditionType TriggerConditionType, byte nValue);

        IHandle<ITrendEvent> TryAddTrendEvent(string strDevAppKey, string strDeviceID, string strFwVersion);
        void AddTrendEventStateNotification(IHandle<ITrendEvent> oHandleTrendEvent, string strStateName, eServiceType ServiceType, string strMsg, string strDestinationKey);
        void UpdateTrendEventState(IHandle<ITrendEvent> oHandleTrendEvent, string strStateName, bool bBroadcast);
        void UpdateTrendEventStateParameter(IHandle<ITrendEvent> oHandleTrendEvent, string strStateName, string strParameterKey, string strParameterValue);
        /// <summary>
        /// Priorities arrive as name-value couples of an int and a service type.
        /// </summary>
        void UpdateTrendEventNotificationPriority(IHandle<ITrendEvent> oHandleTrendEvent, IEnumerable<INameValueCouple<int, eServiceType>> oPriorityList);

        Dictionary<string, ITrendContainer> GetResult();
    }
}
