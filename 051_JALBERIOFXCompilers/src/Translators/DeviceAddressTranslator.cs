/*
 * Writes the device address table, one byte per slot: the N2 addresses of the device applications
 * in list order, padded with zeros up to 32 slots. It also maps a device key or device item to its
 * logical address, which is the device's index in that same list.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Compilers.Translators
{
    public class DeviceAddressTranslator : TableTranslator
    {
        private const int MAX_LOCALBUS_DEVICES = 32;

        public DeviceAddressTranslator(FwDatabase db) : base(db) { }

        public override DBTable Translate(object source)
        {
            DBTable table = (DBTable)DatabaseFactory.CreateTable(eDBTable.TABLE_DEVICEADDR);
            IApplication app = source as IApplication;
            Check.Assert(app != null, "Source must be an IApplication");
            int numDevices = app.DeviceApplications.Count;
            int i = 0;

            // With more than 32 devices all of them are still written and the padding loop does
            // nothing. Each N2 address is truncated to one byte.
            for (; i < numDevices; i++)
            {
                byte n2Addr = (byte)app.DeviceApplications[i].N2Address;
                table.Add("Device " + i, n2Addr);
            }
            
            for (; i < MAX_LOCALBUS_DEVICES; i++)
            {
                table.Add("Device " + i, (byte)0);
            }

            return table;
        }

        /// <summary>
        /// May be slow if application has many devices..
        /// </summary>
        static internal short GetDeviceLogicalAddress(IApplication application, string devKey)
        {
            short addr = 0;
            // A linear search by key. A key that matches no device gives 0, which cannot be told
            // apart from the first device.
            for (	short i = 0; i < application.DeviceApplications.Count; i++)
            {
                if (application.DeviceApplications[i].Key == devKey)
                {
                    addr = i;
                    break;
                }
            }

            return addr;
        }

        static internal short GetDeviceLogicalAddress(IApplication application, IDeviceItem devItem)
        {
            short addr = 0;
            if (devItem != null)
            {
                // The first backslash-separated segment of an item key is used as the device key.
                // For example, "Dev1\Out3" is looked up as "Dev1". A null item gives address 0.
                string[] s = devItem.Key.Split('\\');
                string key = s[0];
                addr = GetDeviceLogicalAddress(application, key);
            }

            return addr;
        }
    }
}
