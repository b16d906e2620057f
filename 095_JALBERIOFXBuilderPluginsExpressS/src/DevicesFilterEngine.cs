/*
 * Chains twelve device filters in a fixed order and gathers their exclusion reasons into its own
 * list. ExecuteFiltering feeds each filter the survivors of the one before and stops once no
 * device is left, so later filters never see rejected devices. CheckDevice instead runs every
 * filter on one device and reports whether all of them accepted it. Both paths report progress
 * after each filter step when a progress handler was given.
 */
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Macro;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Workflows;
using JALBERIO.FX.Common;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class DevicesFilterEngine:AbstractDeviceFilter
    {

        #region IDeviceFilter Members
        
        private List<AbstractDeviceFilter> _cascadeFilters;
        private IWorkflowProgressHandler m_ProgressHandler;

        public DevicesFilterEngine(IWorkflowProgressHandler progressHandler, ExpressContext oContext)
        {
            m_ProgressHandler = progressHandler;
            _cascadeFilters = new List<AbstractDeviceFilter>();
            _cascadeFilters.Add(new UnsupportedDevicesFilter());
            _cascadeFilters.Add(new HwConfigurationFilter(oContext));
            _cascadeFilters.Add(new ObjectConfigurationFilter());
            _cascadeFilters.Add(new ApplicationProfileFilter());
            _cascadeFilters.Add(new DisplayFilter());
            _cascadeFilters.Add(new EventsFilter());
            _cascadeFilters.Add(new TrendsFilter());
            _cascadeFilters.Add(new SNVTSupportFilter());
            _cascadeFilters.Add(new NetworkProtocolFilter());
            // MemorySizeFilter runs ahead of ApplicationDimensionFilter. The latter overrides
            // CheckDevice without calling the base method, so DDB and SDB are checked only here,
            // and it adds the CDB check, which compiles the application.
            _cascadeFilters.Add(new MemorySizeFilter(oContext));
            _cascadeFilters.Add(new HigherFwVersionsFilter());
            _cascadeFilters.Add(new ApplicationDimensionFilter(oContext));
            
        }

        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> ExecuteFiltering(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> inputList, IApplication oApplication)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> outputList = inputList;

            int tc = _cascadeFilters.Count;
            int i = 0;
            foreach (AbstractDeviceFilter filter in _cascadeFilters)
            {
                i++;
                if (m_ProgressHandler != null)
                {
                    // Reports the percentage of filters reached, using integer division: with
                    // twelve filters the first step reports 8 and the last reports 100. The
                    // message text is empty.
                    m_ProgressHandler.HandleEvent("", i * 100 / tc);
                }
                outputList = filter.ExecuteFiltering(outputList, oApplication);
                // The whole list of each filter is appended, and filter lists are never emptied,
                // so running this twice on the same engine repeats earlier reasons.
                ExlusionInfo.AddRange(filter.GetExclusionList());

                if (outputList.Count == 0)
                {
                    break;
                }
            }

            return outputList;
        }


        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            // Only reasons from this device's check are kept in the engine's list; earlier ones
            // are dropped.
            ExlusionInfo.Clear();

            bool ret = true;
            int i = 0;
            int tc = _cascadeFilters.Count;
            foreach (AbstractDeviceFilter filter in _cascadeFilters)
            {
                i++;
                if (m_ProgressHandler != null)
                {
                    m_ProgressHandler.HandleEvent("", i * 100 / tc);
                }
                int before = filter.GetExclusionList().Count();
                // &= does not short-circuit, so every filter runs even after one rejects the
                // device.
                ret &= filter.CheckDevice(oDevIOM, oApplication, stopAtFirstError);
                // A filter's own list also keeps reasons from earlier devices, so only the
                // entries added by this check are taken here.
                ExlusionInfo.AddRange(filter.GetExclusionList().Skip(before));
                
            }
            return ret;
        }

        #endregion
    }
}
