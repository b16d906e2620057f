/*
 * Drops each device/IOM entry when the input also holds an entry with the same device name and the
 * same IOMs but a lower firmware version, so only the lowest version per name and IOM set
 * survives. ExecuteFiltering does all the work, and CheckDevice accepts every pairing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class HigherFwVersionsFilter : AbstractDeviceFilter
    {
        private List<DeviceIOMCouple> m_exclusionList;

        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> ExecuteFiltering(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> inputList, IApplication oApplication)
        {
            List<DeviceIOMCouple> outList = new List<DeviceIOMCouple>();
            m_exclusionList = new List<DeviceIOMCouple>();

            foreach (DeviceIOMCouple oDevIom in inputList)
            {
                string sDevName = oDevIom.FxDevice.Name;
                String sFwVersion = oDevIom.FxDevice.FWVersion;

                // Finds the entries this one beats: same name, same IOMs by ==, and a firmware
                // string that compares higher. With versions "1.2" and "1.3" of one device and IOM
                // set, the "1.3" entry is collected here.
                JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> oExclusionList = inputList.FindAll(d => d.FxDevice.Name == sDevName && d.FxDevice.FWVersion.CompareTo(oDevIom.FxDevice.FWVersion) > 0 && d.IOMs==oDevIom.IOMs);

                if (oExclusionList.Count > 0)
                    m_exclusionList.AddRange(oExclusionList);
            }

            // A second pass keeps the input order and reports each collected entry once, even if
            // it was added more than once above.
            foreach (DeviceIOMCouple oDevIom in inputList)
            {
                if (m_exclusionList.Contains(oDevIom))
                    ExcludeDevice(oDevIom, "Exists lower compatible FwVersion.");
                else
                {
                    outList.Add(oDevIom);
                }
            }
            return new ReadOnlyList<DeviceIOMCouple>(outList);
        }
        
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            return true;
        }
    }
}
