/*
 * Checks whether a device can hold the application once it is compiled for that device. The
 * application is compiled in the format tied to the device type. The sizes of the resulting
 * exports, a fixed system-event allowance and the IOM preview space are then summed, and the total
 * must be positive and no larger than the device's CDB limit. Results are cached by device type
 * and IOM model list, so devices that share both reuse one compile. The cache is reset at each
 * ExecuteFiltering run, and a failed compile is cached as -1 and excludes the device.
 */
using System;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FX.Common;
using System.Collections.Generic;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class ApplicationDimensionFilter : MemorySizeFilter
    {
        private Dictionary<DimensionMappingItem, Int32> m_DimensionsMap;

        public ApplicationDimensionFilter(ExpressContext oContext)
            : base(oContext)
        {
            m_DimensionsMap = new Dictionary<DimensionMappingItem, Int32>();
        }

        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> ExecuteFiltering(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> inputList, IApplication oApplication)
        {
            // A fresh cache for each run, since the cached sizes belong to the application passed
            // to that run. When CheckDevice is called directly, as the filter engine does, it
            // keeps using whatever entries are already there.
            m_DimensionsMap = new Dictionary<DimensionMappingItem, int>();
            return base.ExecuteFiltering(inputList, oApplication);
        }

        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            bool bRet = false;
            IDevice device = oDevIOM.FxDevice;
            Int32 CDBUsed;

            DimensionMappingItem item = new DimensionMappingItem(oDevIOM);

            // Keys compare by Id. Two devices of the same type with the same IOM models in the
            // same order hit the same entry even when they are different objects.
            if (m_DimensionsMap.ContainsKey(item))
            {
                CDBUsed = m_DimensionsMap[item];
            }
            else
            {
                try
                {
                    // Any exception from compiling or measuring is caught and turned into -1. That
                    // value is cached too, so the same failing combination is not compiled again
                    // in this run.
                    CDBUsed = pCalculateApplicationDimension(oDevIOM, oApplication);
                }
                catch
                {
                    CDBUsed = -1;
                }
                m_DimensionsMap.Add(item, CDBUsed);
            }

            // Only a size above zero that fits the device's CDB passes. A value of -1 gets the
            // compile message, and any other value, zero included, is reported against the limit.
            if (CDBUsed > 0 && CDBUsed <= device.FwDimension.CDB)
            {
                bRet = true;
            }
            else
            {
                if (CDBUsed == -1)
                {
                    ExcludeDevice(oDevIOM, "Compiling aborted for device.");
                }
                else
                {
                    ExcludeDevice(oDevIOM, "Application Dimension exceeds the limit:", CDBUsed, device.FwDimension.CDB);
                }

                bRet = false;
            }

            return bRet;
        }

        private Int32 pCalculateApplicationDimension(DeviceIOMCouple devIOM, IApplication oApplication)
        {
            IDevice device = devIOM.FxDevice;
            
            Int32 CDBUsed;

            IApplicationCompiler compiler = pGetCompiler(device, oApplication);
            compiler.Compile();
            IFwDatabase db = (IFwDatabase)compiler.GetResult(eResultFormat.FwDatabase);
            // Takes half the length of the main export. Devices of type L add nothing for the
            // display export, while the other types also add half of its length.
            CDBUsed = db.GetExport().Length / 2;
            
            
            
            if (devIOM.FxDevice.DeviceType != eDeviceType.L)
            {
                CDBUsed = CDBUsed + db.GetDisplayExport().Length / 2;
            }
            CDBUsed = CDBUsed + this.pAddSystemEventBytes(device, oApplication);

            // Adds the CDB part of the same IOM preview that MemorySizeFilter uses for DDB and
            // SDB.
            CDBUsed = CDBUsed + CalculateIOMBytes(devIOM).CDB;

            return CDBUsed;
        }

        private Int32 pAddSystemEventBytes(IDevice oDevice, IApplication oApplication)
        {
            Int32 systemEventBytes = 0;

            // Nothing is added when the device has no events configuration or no system event
            // template, or when its type is neither H nor I.
            if (oDevice.EventsConfiguration != null && oDevice.EventsConfiguration.SystemEventTemplate != null)
            {
                switch (oDevice.DeviceType)
                {
                    // With both a Locale and a Remote display on the first device application,
                    // this case gives 20+500+40+268+268 = 1096; with neither it gives 560.
                    case eDeviceType.H:
                        systemEventBytes += 20;
                        systemEventBytes += 500;
                        systemEventBytes += 40;
                        if (oApplication.DeviceApplications[0].Displays.Locale != null)
                        {
                            systemEventBytes += 268;
                        }
                        if (oApplication.DeviceApplications[0].Displays.Remote != null)
                        {
                            systemEventBytes += 268;
                        }
                        break;

                    // With both displays this case gives 25+100+18 = 143; with neither it gives
                    // 25.
                    case eDeviceType.I:
                        systemEventBytes += 25;
                        if (oApplication.DeviceApplications[0].Displays.Locale != null)
                        {
                            systemEventBytes += 100;
                        }
                        if (oApplication.DeviceApplications[0].Displays.Remote != null)
                        {
                            systemEventBytes += 18;
                        }
                        break;
                }
            }

            return systemEventBytes;
        }



        /// <summary>
        /// The format chosen here must match the one chosen in DimensionMappingItem, because the
        /// cache key stands for a compile done in this format. Any other device type keeps
        /// Undefined.
        /// </summary>
        private IApplicationCompiler pGetCompiler(IDevice oDevice, IApplication oApplication)
        {
            ICompilerFactory factory = FactoryRepository.GetFactory<ICompilerFactory>();
            eCDBApplicationFormat format = eCDBApplicationFormat.Undefined;

            switch (oDevice.DeviceType)
            {
                case eDeviceType.H:
                    format = eCDBApplicationFormat.Distributed;
                    break;
                case eDeviceType.I:
                    format = eCDBApplicationFormat.Intermediate;
                    break;
                case eDeviceType.L:
                    format = eCDBApplicationFormat.Standalone;
                    break;
            }

            return factory.CreateCompiler(format, oApplication);
        }

        /// <summary>
        /// Cache key built from the compile format and the IOM model list. Its identity is entirely
        /// the Id string, which Equals and GetHashCode both use.
        /// </summary>
        public class DimensionMappingItem
        {
            private eCDBApplicationFormat m_format;
            private String m_oIOMs;

            public DimensionMappingItem(DeviceIOMCouple oDevIOM)
            {
                switch (oDevIOM.FxDevice.DeviceType)
                {
                    case eDeviceType.H:
                        m_format = eCDBApplicationFormat.Distributed;
                        break;
                    case eDeviceType.I:
                        m_format = eCDBApplicationFormat.Intermediate;
                        break;
                    case eDeviceType.L:
                        m_format = eCDBApplicationFormat.Standalone;
                        break;
                }

                // A device of type H with IOMs of models X and Y gives " X Y ", so its Id is
                // "Distributed X Y ". With IOMs null the field stays null and the Id is just
                // "Distributed", which differs from the "Distributed " of an empty IOM list.
                if (oDevIOM.IOMs != null)
                {
                    m_oIOMs = " ";
                    foreach (IOM.IOMApplicationModel iom in oDevIOM.IOMs)
                    {
                        m_oIOMs += iom.IOM.Model + " ";
                    }
                }
            }

            public String Id
            {
                get
                {
                    String id = m_format.ToString() + m_oIOMs;
                    return id;
                }
            }

            public override bool Equals(object obj)
            {
                bool b = false;

                DimensionMappingItem item = obj as DimensionMappingItem;

                if (item != null)
                {
                    b = this.Id.Equals(item.Id);
                }

                return b;
            }

            public override int GetHashCode()
            {
                return this.Id.GetHashCode();
            }

            public override string ToString()
            {
                return this.Id;
            }
            

        }

    }
}
