/*
 * Holds the shared machinery of the device filters. Each subclass decides on one device in
 * CheckDevice and records why a device fails through ExcludeDevice. ExecuteFiltering keeps, in
 * input order, only the couples that CheckDevice accepts. Exclusion reasons pile up in one list
 * per filter instance, and nothing here ever empties it, so the list spans every call made on that
 * instance.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Macro;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public abstract class AbstractDeviceFilter:IAbstractDeviceFilter
    {
        private List<Filters.IExclusionInfo> _exlusionInfo;

        public AbstractDeviceFilter()
        {
            _exlusionInfo = new List<Filters.IExclusionInfo>();
        }

        public abstract bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError);

        public virtual JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> ExecuteFiltering(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> inputList, IApplication oApplication)
        {
            List<DeviceIOMCouple> lstDevices = new List<DeviceIOMCouple>();
            foreach (DeviceIOMCouple devIOM in inputList)
            {
                // Passing true lets a subclass return at its first failed rule, so it may record
                // fewer reasons than a full check would.
                if (CheckDevice(devIOM, oApplication, true))
                {
                    lstDevices.Add(devIOM);
                }
            }
            return new ReadOnlyList<DeviceIOMCouple>(lstDevices);
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.FXBuilder.Plugins.Express.Server.Filters.IExclusionInfo> GetExclusionList()
        {
            return new ReadOnlyList<JALBERIO.FXBuilder.Plugins.Express.Server.Filters.IExclusionInfo>(_exlusionInfo);
        }

        protected List<JALBERIO.FXBuilder.Plugins.Express.Server.Filters.IExclusionInfo> ExlusionInfo
        {
            get { return _exlusionInfo; }
        }

        protected void ExcludeDevice(DeviceIOMCouple device, String reason)
        {
            ExclusionInfo ei = new ExclusionInfo(device, reason);
            _exlusionInfo.Add(ei);
        }

        protected void ExcludeDevice(DeviceIOMCouple device, String reason, Int32 current, Int32 max)
        {
            // Appends the figures after a space: reason "DDB Dimension:" with 1050 and 1000
            // becomes "DDB Dimension: 1050/1000".
            ExcludeDevice(device, String.Concat(reason, " ", current, "/", max));
        }
    }
}
