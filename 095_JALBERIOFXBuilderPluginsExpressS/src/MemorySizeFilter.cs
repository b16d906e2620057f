/*
 * Rejects devices whose DDB or SDB limit is smaller than the application's statistics for that
 * memory plus the space its IOMs need. The IOM space comes from an IOMDirector preview built on
 * the shared ExpressContext, which subclasses reuse through CalculateIOMBytes.
 */
using System;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Macro;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class MemorySizeFilter : AbstractDeviceFilter
    {
        protected ExpressContext m_Context;

        public MemorySizeFilter(ExpressContext oContext)
        {
            m_Context = oContext;
        }

        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            IContainerElementStatistics appStats = (oApplication as IContainerElement).Statistics;
            Int32 DDBUsed = appStats.FwDimension.DDB;
            Int32 SDBUsed = appStats.FwDimension.SDB;
            bool bRet = false;
            IDevice device = oDevIOM.FxDevice;

            MemorySpace iomSpace = CalculateIOMBytes(oDevIOM);
            DDBUsed = DDBUsed + iomSpace.DDB;
            SDBUsed = SDBUsed + iomSpace.SDB;

            // Application DDB 900 plus IOM DDB 150 gives 1050. Against a device DDB of 1000 the
            // device is excluded with "DDB Dimension: 1050/1000". A sum equal to the limit passes.
            if (DDBUsed <= device.FwDimension.DDB && SDBUsed <= device.FwDimension.SDB)
            {
                bRet = true;
            }
            else
            {
                if (DDBUsed > device.FwDimension.DDB)
                {
                    ExcludeDevice(oDevIOM, "DDB Dimension:", DDBUsed, device.FwDimension.DDB);
                    // With stopAtFirstError, an SDB overflow is not reported once DDB has already
                    // failed.
                    if (stopAtFirstError)
                    {
                        return false;
                    }
                }

                if (SDBUsed > device.FwDimension.SDB)
                {
                    ExcludeDevice(oDevIOM, "SDB Dimension:", SDBUsed, device.FwDimension.SDB);
                    if (stopAtFirstError)
                    {
                        return false;
                    }
                }

                bRet = false;
            }

            return bRet;
        }

        protected MemorySpace CalculateIOMBytes(DeviceIOMCouple devIOM)
        {
            MemorySpace space = default(MemorySpace);

            // Devices without IOMs skip building an IOMDirector and get default(MemorySpace).
            if (devIOM.NumberOfIOM > 0)
            {
                IOMDirector director = new IOMDirector(m_Context);
                space = director.CalculateIOMsMemoryUsagePreview(devIOM);
            }

            return space;
        }
    }
}
